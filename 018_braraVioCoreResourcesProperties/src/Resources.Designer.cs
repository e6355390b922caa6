namespace braraVio.Core.Resources.Properties
{
	/// <summary>
	///   A strongly-typed resource class, for looking up localized strings, etc.
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
	[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
	public class Resources
	{
		private static global::System.Resources.ResourceManager resourceMan;

		private static global::System.Globalization.CultureInfo resourceCulture;

		internal Resources()
		{
		}

		/// <summary>
		///   Returns the cached ResourceManager instance used by this class.
		/// </summary>
		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		public static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				if (resourceMan == null)
				{
					resourceMan = new global::System.Resources.ResourceManager("braraVio.Core.Resources.Properties.Resources", typeof(Resources).Assembly);
				}
				return resourceMan;
			}
		}

		/// <summary>
		///   Overrides the current thread's CurrentUICulture property for all
		///   resource lookups using this strongly typed resource class.
		/// </summary>
		[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		public static global::System.Globalization.CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}

		public static string Error_SubsystemNotInitialized1
		{
			get
			{
				return ResourceManager.GetString("Error_SubsystemNotInitialized1", resourceCulture);
			}
		}

		public static string Header_AssigningPermissions
		{
			get
			{
				return ResourceManager.GetString("Header_AssigningPermissions", resourceCulture);
			}
		}

		public static string Header_ExportingBinaryObjects
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingBinaryObjects", resourceCulture);
			}
		}

		public static string Header_ExportingCustomFunctions
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingCustomFunctions", resourceCulture);
			}
		}

		public static string Header_ExportingDatabaseOptions
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingDatabaseOptions", resourceCulture);
			}
		}

		public static string Header_ExportingFields
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingFields", resourceCulture);
			}
		}

		public static string Header_ExportingFonts
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingFonts", resourceCulture);
			}
		}

		public static string Header_ExportingImageLists
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingImageLists", resourceCulture);
			}
		}

		public static string Header_ExportingLayoutControls
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingLayoutControls", resourceCulture);
			}
		}

		public static string Header_ExportingLayoutFrames
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingLayoutFrames", resourceCulture);
			}
		}

		public static string Header_ExportingMacros
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingMacros", resourceCulture);
			}
		}

		public static string Header_ExportingPermissions
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingPermissions", resourceCulture);
			}
		}

		public static string Header_ExportingPersVars
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingPersVars", resourceCulture);
			}
		}

		public static string Header_ExportingRelations
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingRelations", resourceCulture);
			}
		}

		public static string Header_ExportingTables
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingTables", resourceCulture);
			}
		}

		public static string Header_ExportingTenants
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingTenants", resourceCulture);
			}
		}

		public static string Header_ExportingUsers
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingUsers", resourceCulture);
			}
		}

		public static string Header_ExportingVbaModules
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingVbaModules", resourceCulture);
			}
		}

		public static string Header_ExportingWorkspaceGroups
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingWorkspaceGroups", resourceCulture);
			}
		}

		public static string Header_ExportingWorkspaces
		{
			get
			{
				return ResourceManager.GetString("Header_ExportingWorkspaces", resourceCulture);
			}
		}

		public static string Header_FormControls
		{
			get
			{
				return ResourceManager.GetString("Header_FormControls", resourceCulture);
			}
		}

		public static string Header_ListColumns
		{
			get
			{
				return ResourceManager.GetString("Header_ListColumns", resourceCulture);
			}
		}

		public static string Header_SubFormControls
		{
			get
			{
				return ResourceManager.GetString("Header_SubFormControls", resourceCulture);
			}
		}

		public static string Header_SubFormControls1
		{
			get
			{
				return ResourceManager.GetString("Header_SubFormControls1", resourceCulture);
			}
		}

		public static string Header_Workspaces
		{
			get
			{
				return ResourceManager.GetString("Header_Workspaces", resourceCulture);
			}
		}

		public static string Message_AnalyzingDocument2
		{
			get
			{
				return ResourceManager.GetString("Message_AnalyzingDocument2", resourceCulture);
			}
		}

		public static string Message_CreateThumb
		{
			get
			{
				return ResourceManager.GetString("Message_CreateThumb", resourceCulture);
			}
		}

		public static string Message_CreatingThumbnail1
		{
			get
			{
				return ResourceManager.GetString("Message_CreatingThumbnail1", resourceCulture);
			}
		}

		public static string Message_DocumentExportFinished2
		{
			get
			{
				return ResourceManager.GetString("Message_DocumentExportFinished2", resourceCulture);
			}
		}

		public static string Message_DocumentMarkedAsOrphan1
		{
			get
			{
				return ResourceManager.GetString("Message_DocumentMarkedAsOrphan1", resourceCulture);
			}
		}

		public static string Message_ExtractingDocument1
		{
			get
			{
				return ResourceManager.GetString("Message_ExtractingDocument1", resourceCulture);
			}
		}

		public static string Message_IndexCreatedFor2
		{
			get
			{
				return ResourceManager.GetString("Message_IndexCreatedFor2", resourceCulture);
			}
		}

		public static string Message_IndexingDocument1
		{
			get
			{
				return ResourceManager.GetString("Message_IndexingDocument1", resourceCulture);
			}
		}

		public static string Message_LinkWithoutName1
		{
			get
			{
				return ResourceManager.GetString("Message_LinkWithoutName1", resourceCulture);
			}
		}

		public static string Message_ThumbnailCreatedFor2
		{
			get
			{
				return ResourceManager.GetString("Message_ThumbnailCreatedFor2", resourceCulture);
			}
		}

		public static string Tooltip_CreateNewEntry
		{
			get
			{
				return ResourceManager.GetString("Tooltip_CreateNewEntry", resourceCulture);
			}
		}

		public static string Warning_AnalysisFailed1
		{
			get
			{
				return ResourceManager.GetString("Warning_AnalysisFailed1", resourceCulture);
			}
		}

		public static string Warning_DocumentNotFound
		{
			get
			{
				return ResourceManager.GetString("Warning_DocumentNotFound", resourceCulture);
			}
		}

		public static string Warning_FailedSavingSymbol1
		{
			get
			{
				return ResourceManager.GetString("Warning_FailedSavingSymbol1", resourceCulture);
			}
		}

		public static string Warning_FieldDescriptorIsMissing1
		{
			get
			{
				return ResourceManager.GetString("Warning_FieldDescriptorIsMissing1", resourceCulture);
			}
		}

		public static string Warning_LocalFileNotFound1
		{
			get
			{
				return ResourceManager.GetString("Warning_LocalFileNotFound1", resourceCulture);
			}
		}
	}
}
