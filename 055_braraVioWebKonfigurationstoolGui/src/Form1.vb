''' <summary>
''' Exports the design of a database, opened through its COM interop layer, as UTF-16 XML files and
''' PNG images for a web client. btnGo_Click checks the inputs and runs StartImport on a background
''' thread. StartImport checks the license, detects translation languages and then calls ReadODB and
''' WriteTableLayouts, once per language or once in all. ReadODB writes config.xml and, while
''' walking workspaces, columns and frames, collects the table layout names that WriteTableLayouts
''' turns into one file each. All XML goes through the shared XMLobj writer, so only one file is
''' open at a time. Connection settings live in the registry and export profiles in encrypted
''' application settings.
''' </summary>
Public Class Form1
#Region "Member"

    ''' <summary>
    ''' One log4net logger for the form type, used for debug, info, warning and error messages. It
    ''' is separate from the on-screen log that WriteLog fills and WriteLogFile saves.
    ''' </summary>
    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(Form1))

#End Region

#Region "Constants"

    ''' <summary>
    ''' Relative path that ReadSettings appends to a prefix of the common application data folder to
    ''' build the default database path it returns for the orgDB setting.
    ''' </summary>
    Private Const defaultDatabase As String = "\OrgDB\braraVio CRM 2010\braraVioCRM2010-Standard.odb"

    'Constants
    Private Const TRANSLATION_PREFIX As String = "Translation("

#End Region

#Region "Enums"

#End Region

    'Global Vars
    Private _data As braraVio.Interop.Data.Application
    Private _server As braraVio.Interop.DbServer.Server
    ''' <summary>
    ''' Database of the open application. StartImport takes it from _data.Database and uses it for
    ''' the license check, the Translations table and the current user's "language" property.
    ''' </summary>
    Private _database As braraVio.Interop.DbServer.Database
    Private _imageListsCreated As New List(Of String)
    ''' <summary>
    ''' Root folder of the current export. btnGo_Click sets it to the output folder plus the display
    ''' name, and CreateOutputDirectories replaces it for each language, so every icon, image list,
    ''' layout and config.xml path is built from the value it holds at that moment.
    ''' </summary>
    Private _outputPath As String = String.Empty

#Region "Fields"

    ''' <summary>
    ''' When True, StartImport writes its step-by-step progress and error details to the on-screen
    ''' log. Only its declaration assigns it in the shown code.
    ''' </summary>
    Private _debug As Boolean = True

    '-------------------------------------------------------
    'Global Xml Variables
    '-----------------------
    Private XMLobj As System.Xml.XmlTextWriter
    Private mStart As DateTime

    ''' <summary>
    ''' Twips per screen pixel at 96 DPI (1440 twips per inch divided by 96). Twips2Pixel floors the
    ''' result, while CreateControlAttributes and the list column widths divide by it directly and
    ''' keep the fraction.
    ''' </summary>
    Const TwipsToPixel As Integer = 15

#End Region

    ''' <summary>
    ''' Names of the table layouts referenced by the frames written in the current ReadODB pass.
    ''' ReadODB clears it, WriteWorkSpaceFrame adds to it and WriteTableLayouts reads it, so this
    ''' set decides which layout files are written. A layout used by several frames still gets one
    ''' file.
    ''' </summary>
    Private _table_layouts As New HashSet(Of String)


#Region "Methods"

    ''' <summary>
    ''' Writes one workspace frame. A table layout frame becomes a WorkSpaceColumnFrame element and
    ''' records its layout name. A static-columns frame recurses through WriteWorkspaceColumn, so
    ''' frames and columns can nest to any depth. An unknown frame type writes nothing, and a
    ''' Nothing frame is ignored.
    ''' </summary>
    Private Sub WriteWorkSpaceFrame(ByVal workSpaceFrame As braraVio.Interop.Data.WorkspaceFrame)
        If workSpaceFrame Is Nothing Then
        Else
            Dim currentFrame As braraVio.Interop.Data.WorkspaceFrame = workSpaceFrame
            If currentFrame.Type = braraVio.Interop.Data.OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeTableLayout Then
                Dim FormDefaultHeight As String = "100%"
                Dim Height As String = "100%"
                Dim Table As String = String.Empty
                Dim TableLayout As braraVio.Interop.Data.TableLayout = Nothing
                ' Each layout read sits in its own Try because the COM property can throw. A
                ' failure only goes to the debug output and leaves the default ("100%" or empty)
                ' in place.
                Try
                    TableLayout = currentFrame.TableLayout
                Catch ex As Exception
                    Debug.WriteLine("TableLayout => " & ex.Message)
                End Try
                ' A height of zero or less keeps "100%". Otherwise the twips become whole pixels:
                ' 3000 twips gives "200px", and 3010 twips also gives "200px" because Twips2Pixel
                ' floors 200.67.
                If currentFrame.Height > 0 Then
                    Height = Twips2Pixel(workSpaceFrame.Height).ToString & "px"
                End If
                Try
                    If currentFrame.TableLayout.FormDefaultHeight > 0 Then
                        FormDefaultHeight = Twips2Pixel(workSpaceFrame.TableLayout.FormDefaultHeight).ToString & "px"
                    End If
                Catch ex As Exception
                    Debug.WriteLine("TableLayout.FormDefaultHeight => " & ex.Message)
                End Try

                Try
                    If Not currentFrame.TableLayout.Table Is Nothing Then
                        Table = currentFrame.TableLayout.Table.Name
                    End If
                Catch ex As Exception
                    Debug.WriteLine("TableLayout.Table => " & ex.Message)
                End Try

                'Write To XML File
                XMLStartElement("WorkSpaceColumnFrame")

                ' These attributes belong to the WorkSpaceColumnFrame element just started inside
                ' the caller's WorkSpaceColumnFrames element, so they must come before
                ' XMLEndElement closes it.
                XMLAttribute("Height", Height)
                XMLAttribute("TableLayout", If(TableLayout IsNot Nothing, TableLayout.Name, String.Empty))
                XMLAttribute("Table", Table)
                XMLAttribute("FormDefaultHeight", FormDefaultHeight)


                ' After the element is closed, only a layout that could actually be read is
                ' recorded. The HashSet ignores a name an earlier frame already added, so
                ' WriteTableLayouts writes each layout once.
                XMLEndElement()

                'TableLayout Hashset erweitern
                If TableLayout IsNot Nothing Then _table_layouts.Add(TableLayout.Name)
            ElseIf currentFrame.Type = braraVio.Interop.Data.OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeStaticColumns Then
                ' A static-columns frame holds its own columns. They are written inside a
                ' WorkSpaceColumns element, each through WriteWorkspaceColumn, which writes their
                ' frames in turn.
                XMLStartElement("WorkSpaceColumns")
                For Each Column As braraVio.Interop.Data.WorkspaceColumn In currentFrame.Columns
                    WriteWorkspaceColumn(Column)
                Next
                XMLEndElement()
            ElseIf currentFrame.Type = braraVio.Interop.Data.OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeUnknown Then
            End If
            currentFrame = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes one workspace column as a WorkSpaceColumn element with a Width attribute and a
    ''' WorkSpaceColumnFrames child that holds each of its frames. A width of zero or less stays
    ''' "100%", while 4500 twips becomes "300px". The two closing calls end the frames element first
    ''' and then the column element.
    ''' </summary>
    Private Sub WriteWorkspaceColumn(ByVal workSpaceColumn As braraVio.Interop.Data.WorkspaceColumn)
        If workSpaceColumn Is Nothing Then
        Else
            Dim currentColumn As braraVio.Interop.Data.WorkspaceColumn = workSpaceColumn
            Dim Width As String = "100%"
            If workSpaceColumn.Width > 0 Then
                Width = Twips2Pixel(workSpaceColumn.Width).ToString & "px"
            End If
            XMLStartElement("WorkSpaceColumn")
            XMLAttribute("Width", Width)
            XMLStartElement("WorkSpaceColumnFrames")

            For Each Frame As braraVio.Interop.Data.WorkspaceFrame In workSpaceColumn.Frames
                WriteWorkSpaceFrame(Frame)
            Next
            XMLEndElement()
            XMLEndElement()

            currentColumn = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes one workspace as a WorkSpace element inside the WorkSpaces element that ReadODB has
    ''' opened for its group, followed by the workspace's columns. The icon is exported as PNG files
    ''' named after the workspace. A translation title is replaced by its evaluated text, and the
    ''' properties are joined into CustomOptions.
    ''' </summary>
    Private Sub WriteWorkspace(ByVal workSpace As braraVio.Interop.Data.Workspace)
        If workSpace Is Nothing Then
        Else
            Dim currentWorkspace As braraVio.Interop.Data.Workspace = workSpace
            ' Raising Maximum by two while Value rises by one keeps Value below Maximum, so
            ' setting Value never goes out of range however many workspaces follow.
            Me.lblProgressBar.Maximum += 2
            Me.lblProgressBar.Value += 1
            Dim icon As String = ""
            Dim icon_small As String = ""
            Dim CustomOptions As String = String.Empty
            Dim TitlePrq As String = String.Empty
            Dim Title As String = currentWorkspace.Title
            If currentWorkspace.HasIcon Then
                ' The same icon is saved to two .ico paths. The first is converted at its own size
                ' and the second is scaled to 16 by 16, giving for example "Workspace_Sales.png"
                ' and "Workspace_Sales_small.png". Only the small .ico is deleted afterwards, so
                ' the full-size .ico stays in the Icons folder.
                Dim iconPath As String = IO.Path.Combine(_outputPath, "Icons\Workspace_" & currentWorkspace.Name & ".ico")
                Dim iconPath_small As String = IO.Path.Combine(_outputPath, "Icons\Workspace_" & currentWorkspace.Name & "_small.ico")
                currentWorkspace.SaveIcon(iconPath)
                currentWorkspace.SaveIcon(iconPath_small)
                SaveIconAsPng(iconPath)
                SaveIconAsPng(iconPath_small, 16, 16)
                System.IO.File.Delete(iconPath_small)
                icon = "Workspace_" & currentWorkspace.Name & ".png"
                icon_small = "Workspace_" & currentWorkspace.Name & "_small.png"
            End If
            Dim Permission As String = String.Empty
            'Group Permmission
            If Not workSpace.Permission Is Nothing Then Permission = workSpace.Permission.Name
            'Permission
            If Not currentWorkspace.TitlePrq Is Nothing Then
                TitlePrq = currentWorkspace.TitlePrq.Expression
                ' An expression starting with TRANSLATION_PREFIX is cleared from TitlePrq, and its
                ' evaluated value becomes Title. This gives the web client fixed text in the
                ' language set for this pass. Any other expression is exported unchanged, together
                ' with the stored title.
                If Not String.IsNullOrWhiteSpace(TitlePrq) AndAlso (TitlePrq.StartsWith(TRANSLATION_PREFIX)) Then
                    TitlePrq = String.Empty
                    Title = currentWorkspace.TitlePrq.Evaluate(braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum.orgDbFieldEvalModeUseAngela)
                End If
            End If

            'Properties
            For Each [property] As braraVio.Interop.Data.Property In currentWorkspace.Properties
                ' Properties are joined as "name=value;" pairs, so properties A=1 and B=x give
                ' "A=1;B=x;". Names and values are written without escaping.
                CustomOptions &= [property].Name & "=" & [property].Value.ToString & ";"
            Next

            'Write To XML File
            XMLStartElement("WorkSpace")
            XMLAttribute("Title", Title)
            XMLAttribute("TitlePrq", TitlePrq)
            XMLAttribute("CustomOptions", CustomOptions)
            XMLAttribute("Name", currentWorkspace.Name)
            XMLAttribute("Permission", Permission)
            XMLAttribute("Icon", icon)
            XMLAttribute("IconSmall", icon_small)

            ' The log line uses the stored title, not the translated one written to the XML.
            WriteLog("  Workspace: " & currentWorkspace.Title & " (" & workSpace.Name & ")")

            ' Columns are written only after all workspace attributes, because an XML writer
            ' accepts attributes only before the element's first child.
            XMLStartElement("WorkSpaceColumns")
            For Each Column As braraVio.Interop.Data.WorkspaceColumn In currentWorkspace.Columns
                WriteWorkspaceColumn(Column)
            Next
            XMLEndElement()

            XMLEndElement()
            currentWorkspace = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Writes the attributes of one form control, and for some types child elements, onto the
    ''' FormControl or SubFormControl element its caller has opened and will close. Each value
    ''' starts at a default and is filled only for the control types listed in its check.
    ''' tblLayoutName prefixes the exported icon file names and is passed unchanged into the
    ''' controls of sub-forms.
    ''' </summary>
    Private Sub CreateControlAttributes(ByVal frm As braraVio.Interop.Data.FormControl, ByVal tblLayoutName As String)
        Dim frmControl As braraVio.Interop.Data.FormControl = frm
        Dim version As Integer = 4
        version = CInt(_data.Version.Substring(0, 1))

        'Variables
        Dim ParserRequest As String = String.Empty
        Dim ToolTip As String = String.Empty
        Dim Field As String = String.Empty
        Dim Text As String = String.Empty
        Dim Align_Key As String = "left"
        Dim ToolTipParserRequest As String = String.Empty
        Dim MacroName As String = String.Empty
        Dim ImageList As String = String.Empty
        Dim Top As String = "0px"
        Dim Left As String = "0px"
        Dim Width As String = "100%"
        Dim Height As String = "100%"
        Dim Decimals As Integer = 0
        Dim MaxLength As String = "255"
        Dim Name As String = String.Empty
        Dim CustomOptions As String = String.Empty
        Dim WordWrap As Boolean = False
        Dim StaticParserRequest As String = String.Empty
        Dim IsDynamicArray As Boolean = False
        Dim ViewStateParserRequest As String = String.Empty
        Dim FontPrq As String = String.Empty
        Dim DynamicParserRequest As String = String.Empty
        Dim ProgId As String = String.Empty
        Dim Icon As String = String.Empty
        Dim LookupValues As String = String.Empty
        Dim Shortcut As Boolean = False

        ' Positions and sizes are divided by TwipsToPixel without rounding and formatted with the
        ' invariant culture, so the decimal separator is always a dot. For example, 1500 twips
        ' gives "100px" and 1512 twips gives "100.8px". Zero or negative values keep "0px" or
        ' "100%".
        If frmControl.Top > 0 Then
            Dim topPixels As Double = frmControl.Top / Global.braraVio.Web.Konfigurationstool.Gui1.Form1.TwipsToPixel
            Top = topPixels.ToString(System.Globalization.CultureInfo.InvariantCulture) & "px"
        End If

        If frmControl.Left > 0 Then
            Dim leftPixels As Double = frmControl.Left / Global.braraVio.Web.Konfigurationstool.Gui1.Form1.TwipsToPixel
            Left = leftPixels.ToString(System.Globalization.CultureInfo.InvariantCulture) & "px"
        End If
        If frmControl.Width > 0 Then
            Dim widthPixels As Double = frmControl.Width / Global.braraVio.Web.Konfigurationstool.Gui1.Form1.TwipsToPixel
            Width = widthPixels.ToString(System.Globalization.CultureInfo.InvariantCulture) & "px"
        End If
        If frmControl.Height > 0 Then
            Dim heightPixels As Double = frmControl.Height / Global.braraVio.Web.Konfigurationstool.Gui1.Form1.TwipsToPixel
            Height = heightPixels.ToString(System.Globalization.CultureInfo.InvariantCulture) & "px"
        End If

        ' Decimals is exported only for the listed button, date, numeric and choice types, and
        ' only when positive. All other controls report 0.
        If frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeDate _
        OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeNumber OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeCurrency OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeCombobox OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeRadioButton OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeListbox Then
            If frmControl.Decimals > 0 Then
                Decimals = frmControl.Decimals
            End If
        End If

        Name = frmControl.Name
        ' Properties are joined with the same "name=value;" format used for workspaces and
        ' layouts.
        For Each [property] As braraVio.Interop.DbServer.Property In frmControl.Properties
            CustomOptions &= [property].Name & "=" & [property].Value & ";"
        Next
        'MacroName
        If frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeFunction Then
            If Not frmControl.MacroName Is Nothing Then
                MacroName = frmControl.MacroName
            End If
        End If

        'Lookup Dynamic TableLayout
        If (frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeCombobox _
        Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeListbox _
        Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeRadioButton) Then
            ' For combo box, list box and radio controls bound to a field with a find-lookup, the
            ' lookup's parser expression is exported as DynamicParserRequest. IsDynamicArray turns
            ' True when the lookup table has at least one detail relation.
            If Not frmControl.Field Is Nothing Then
                If Not frmControl.Field.LookupValues Is Nothing Then
                    If frmControl.Field.LookupValues.Options = braraVio.Interop.DbServer.OrgDbPersistVarEnum.orgDbPersistVarFindLookup Then
                        DynamicParserRequest = frmControl.Field.LookupValues.ParserRequest.Expression
                        If frmControl.Field.LookupValues.Table.DetailRelations.Count > 0 Then
                            IsDynamicArray = True
                        End If
                    End If
                End If

            End If
        End If



        ' Buttons, address, form and function controls skip the field binding. Other bound
        ' controls export the field name. String fields replace the "255" MaxLength default with
        ' the field's string length, and non-string fields keep "255".
        If Not (frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton) And Not (frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeAdress) And Not (frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeForm) And Not (frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeFunction) Then
            If Not frmControl.Field Is Nothing Then
                If frmControl.Field.Type = braraVio.Interop.DbServer.OrgDbFieldTypesEnum.orgDbFieldTypeString Then
                    Dim max As Integer = frmControl.Field.StringLength
                    MaxLength = max.ToString
                End If
                Field = frmControl.Field.Name
            End If
        End If

        'Tooltip
        If Not (frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeImage) Then
            ' The tooltip expression is read for every type except images. A translation tooltip
            ' is evaluated further down.
            If Not frmControl.ToolTipParserRequest Is Nothing Then
                ToolTip = frmControl.ToolTipParserRequest.Expression.ToString
            End If
        End If

        'ParserRequest
        If (frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeDate Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeAdress) Then
            ' ParserRequest is read only for buttons, date and address controls. The translation
            ' check further down sees only these values.
            If Not frmControl.ParserRequest Is Nothing Then
                ParserRequest = frmControl.ParserRequest.Expression
            End If
        End If

        'FontPrq
        If Not frmControl.FontPrq Is Nothing Then
            FontPrq = frmControl.FontPrq.Expression
        End If

        'ViewStatePrq
        If Not (frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeImage) Then
            If Not frmControl.ViewStatePrq Is Nothing Then
                ViewStateParserRequest = frmControl.ViewStatePrq.Expression
            End If
        End If

        'Mehrzeile
        If frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeDate Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeDate Then
            ' WordWrap is read only for buttons and date controls and otherwise stays False.
            WordWrap = frm.WordWrap
        End If

        'Text
        If frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeFunction Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeDate Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeAdress Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeText Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeCombobox Then
            ' Text is kept only for the listed types. For buttons, date and address controls it
            ' can later be replaced by the evaluated translation ParserRequest.
            If Not frmControl.Text Is Nothing Then
                Text = frmControl.Text.ToString
            End If
        End If

        'prgId
        If frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeImage Then
            ProgId = frmControl.ProgId
        End If

        'Shortcut
        If frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeFunction Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton Then
            Shortcut = frmControl.Shortcut
        End If

        'Lookup Feld
        If (frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeListbox OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeNumber OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeRadioButton OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeTime OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeProgress OrElse frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeCurrency) AndAlso frm.LookupValues IsNot Nothing Then
            ' frm and frmControl hold the same object, so reading LookupValues through frm gives
            ' the same value. The lookup name is exported only for the listed numeric, time,
            ' progress and choice types.
            LookupValues = frm.LookupValues.Name
        End If
        Dim DefaultFont As String = String.Empty

        'Icon des Makros
        If frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeFunction Then
            ' The macro's icon is looked up by name in the application's macro collection. Any
            ' failure, including a missing macro, is swallowed and leaves Icon empty. The PNG name
            ' combines layout and macro, so layout "Kunden" and macro "Print" give
            ' "TblLayout_Kunden_Print.png". The temporary .ico is deleted after conversion.
            If Not String.IsNullOrEmpty(frmControl.MacroName) Then
                Try
                    If _data.Macros(frmControl.MacroName).HasIcon Then
                        Dim macroIconName As String = tblLayoutName
                        If Not frmControl.MacroName Is Nothing Then
                            macroIconName = macroIconName & "_" & frmControl.MacroName.ToString
                        Else
                            macroIconName = macroIconName & "_" & DateTime.Now.Ticks.ToString
                        End If
                        Dim macroIconPath As String = IO.Path.Combine(_outputPath, "Icons\TblLayout_" & macroIconName & ".ico")
                        Icon = "TblLayout_" & macroIconName & ".png"
                        _data.Macros(frmControl.MacroName).SaveIcon(macroIconPath)
                        SaveIconAsPng(macroIconPath)
                        System.IO.File.Delete(macroIconPath)
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        'Icon des Steuerelements
        If frmControl.HasIcon Then
            ' This runs after the macro branch, so when both the macro and the control have an
            ' icon, the control's icon wins. It replaces Icon and, with a macro name set, writes
            ' to the same file name. A Nothing macro name uses a new 32-digit GUID for a unique
            ' name. An empty name is not Nothing, so such controls share a name ending in an
            ' underscore.
            Dim controlIconName As String = tblLayoutName
            If Not frmControl.MacroName Is Nothing Then
                controlIconName = controlIconName & "_" & frmControl.MacroName.ToString
            Else
                controlIconName = controlIconName & "_" & Guid.NewGuid().ToString("N")
            End If
            Dim controlIconPath As String = IO.Path.Combine(_outputPath, "Icons\TblLayout_" & controlIconName & ".ico")
            Icon = "TblLayout_" & controlIconName & ".png"
            frmControl.SaveIcon(controlIconPath)
            SaveIconAsPng(controlIconPath)
            System.IO.File.Delete(controlIconPath)
        End If

        'ImageList
        If frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeDate Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeListbox Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeRadioButton Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeImageList Or frmControl.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton Then
            ' Reading the image list can throw. The error goes to the debug output and the
            ' on-screen log, and ImageList stays empty.
            Try
                If Not frmControl.ImageList Is Nothing Then
                    If Not String.IsNullOrEmpty(frmControl.ImageList.Name) Then
                        ImageList = frmControl.ImageList.Name
                    End If
                End If
            Catch ex As Exception
                Debug.WriteLine("Exception in ImageList => " & ex.Message)
                WriteLog("Error in ImageList5 => " & ex.Message)
            End Try
        End If

        ' Center, left and right map to lower-case names. Unknown and vertical-center alignment
        ' keep the "left" default.
        Select Case frm.Align
            Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignCenter : Align_Key = "center"
            Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignLeft : Align_Key = "left"
            Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignRight : Align_Key = "right"
            Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignUnknown
            Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignVCenter
        End Select

        ' These attributes must be written before the Font and SubForms children below. WordWrap
        ' is a Boolean passed to a String parameter, so it is written as "True" or "False".
        XMLAttribute("Decimals", Decimals.ToString)
        XMLAttribute("WordWrap", WordWrap)
        ' Flat defaults to "True". It becomes "False" only for buttons and date controls whose
        ' Flat is off, so every other type reports "True".
        Dim strFlat As String = "True"
        If frm.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton Or frm.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeDate Or frm.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeButton Then
            If frm.Flat = False Then
                strFlat = "False"
            End If
        End If

        ' A translation ParserRequest is evaluated into Text, and both request values are cleared,
        ' so the client shows fixed translated text instead of evaluating an expression. Because
        ' ParserRequest was read only for buttons, date and address controls, only those can reach
        ' this branch.
        If Not String.IsNullOrWhiteSpace(ParserRequest) AndAlso (ParserRequest.StartsWith(TRANSLATION_PREFIX)) Then
            ParserRequest = String.Empty
            StaticParserRequest = String.Empty
            Text = frmControl.ParserRequest.Evaluate(braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum.orgDbFieldEvalModeUseAngela)
        End If

        ' A translation tooltip is evaluated and wrapped in double-quote characters, so an
        ' evaluated Save is exported as Save with a quote on each side. An empty result stays
        ' empty, without quotes.
        If Not String.IsNullOrWhiteSpace(ToolTip) AndAlso (ToolTip.StartsWith(TRANSLATION_PREFIX)) Then
            ToolTip = frmControl.ToolTipPrq.Evaluate(braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum.orgDbFieldEvalModeUseAngela)
            If Not String.IsNullOrWhiteSpace(ToolTip) Then
                ToolTip = """" & ToolTip & """"
            End If
        End If


        'Write To XML File
        XMLAttribute("Type", frm.Type.ToString)
        XMLAttribute("Field", Field)
        XMLAttribute("Text", Text)
        XMLAttribute("MacroName", MacroName)
        XMLAttribute("ParserRequest", ParserRequest)
        XMLAttribute("Align", Align_Key)
        XMLAttribute("Flat", strFlat)
        XMLAttribute("Top", Top)
        XMLAttribute("Left", Left)
        XMLAttribute("Width", Width)
        XMLAttribute("Height", Height)
        XMLAttribute("Icon", Icon)
        XMLAttribute("ImageList", ImageList)
        XMLAttribute("MaxLength", MaxLength)
        XMLAttribute("ToolTip", ToolTip)
        XMLAttribute("Name", Name)
        XMLAttribute("CustomOptions", CustomOptions)

        XMLAttribute("IsDynamicArray", IsDynamicArray.ToString)
        XMLAttribute("ViewStateParserRequest", ViewStateParserRequest)
        XMLAttribute("FontPrq", FontPrq)
        XMLAttribute("DynamicParserRequest", DynamicParserRequest)
        XMLAttribute("ProgId", ProgId)
        XMLAttribute("LookupValues", LookupValues)
        XMLAttribute("IsShortcut", Shortcut.ToString)


        ' DefaultFont is written as "True" or "False". Only when it is False does a Font child
        ' carry the face name, bold, color, italic, size and underline values.
        XMLAttribute("DefaultFont", frm.DefaultFont.ToString)
        If Not frm.DefaultFont Then
            XMLStartElement("Font")
            XMLAttribute("FaceName", frm.Font.FaceName.ToString)
            XMLAttribute("Bold", frm.Font.Bold.ToString)
            XMLAttribute("Color", frm.Font.Color.ToString)
            XMLAttribute("Italic", frm.Font.Italic.ToString)
            XMLAttribute("Size", frm.Font.Size.ToString)
            XMLAttribute("Underline", frm.Font.Underline.ToString)
            XMLEndElement()
        End If


        ' A form-type control embeds sub-forms. Each sub-form becomes a SubForm element with its
        ' own attributes and a SubFormControls list. Each of its controls is written by calling
        ' this method again inside a SubFormControl element, so nesting follows the design to any
        ' depth.
        If frm.Type = braraVio.Interop.Data.OrgDataControlTypesEnum.orgDataControlTypeForm Then
            XMLStartElement("SubForms")

            For Each subForm As braraVio.Interop.Data.SubForm In frm.SubForms
                Dim properties As String = String.Empty
                Dim SubFormName As String = String.Empty
                Dim SubFormTitle As String = String.Empty
                Dim SubFormTitlePrq As String = String.Empty
                Dim Permission As String = String.Empty
                Dim ViewStatePrq As String = String.Empty
                SubFormName = subForm.Name
                SubFormTitle = subForm.Title
                If Not subForm.TitlePrq Is Nothing Then
                    SubFormTitlePrq = subForm.TitlePrq.Expression
                End If
                If Not subForm.Permission Is Nothing Then
                    Permission = subForm.Permission.Name
                End If
                If Not subForm.ViewStatePrq Is Nothing Then
                    ViewStatePrq = subForm.ViewStatePrq.Expression
                End If

                For Each [property] As braraVio.Interop.DbServer.Property In subForm.Properties
                    properties &= [property].Name & "=" & [property].Value & ";"
                Next

                ' The same translation rule as for workspace titles applies: the expression is
                ' cleared and the evaluated title is exported.
                If Not String.IsNullOrWhiteSpace(SubFormTitlePrq) AndAlso (SubFormTitlePrq.StartsWith(TRANSLATION_PREFIX)) Then
                    SubFormTitlePrq = String.Empty
                    SubFormTitle = subForm.TitlePrq.Evaluate(braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum.orgDbFieldEvalModeUseAngela)
                End If

                'Write To XML File
                XMLStartElement("SubForm")
                XMLAttribute("Name", SubFormName)
                XMLAttribute("Title", SubFormTitle)
                XMLAttribute("TitlePrq", SubFormTitlePrq)
                XMLAttribute("ViewStateParserRequest", ViewStatePrq)
                XMLAttribute("Permission", Permission)
                XMLAttribute("CustomOptions", properties)

                XMLStartElement("SubFormControls")
                For Each control As braraVio.Interop.Data.FormControl In subForm.FormControls
                    XMLStartElement("SubFormControl")
                    CreateControlAttributes(control, tblLayoutName)
                    XMLEndElement()
                Next
                XMLEndElement()

                XMLEndElement()

            Next
            XMLEndElement()
        End If
        frmControl = Nothing
    End Sub

    ''' <summary>
    ''' Writes one XML file per name in _table_layouts into the TableLayouts folder, holding the
    ''' layout's attributes, its form controls and its list columns. Names that are not among the
    ''' application's layouts are skipped. This must run after ReadODB, which fills the set. Because
    ''' it builds paths from _outputPath, each language pass writes into its own folder.
    ''' </summary>
    Private Sub WriteTableLayouts()
        If Not (_data Is Nothing) Then
            Try
                ' Maximum is set to the number of all layouts, not of collected names.
                ' UpdateProgressbar wraps back to zero when the value reaches the maximum, so the
                ' bar stays in range either way.
                Me.lblProgressBar.Maximum = _data.TableLayouts.Count

                For Each tblLayoutName As String In _table_layouts
                    If _data.TableLayouts.IsItem(tblLayoutName) Then
                        Dim TempTableLayout As braraVio.Interop.Data.TableLayout = _data.TableLayouts.Item(tblLayoutName)
                        Dim FormDefaultHeight As String = "100%"

                        'Update STATUS Fortschrittsanzeige
                        UpdateProgressbar()
                        WriteLog("Schreibe Tabellenlayout: " & TempTableLayout.Name.ToString)
                        'Twips2Pixel
                        If TempTableLayout.FormDefaultHeight > 0 Then
                            ' Here the height is written as a bare pixel number, so 6000 twips
                            ' gives "400". The frame elements instead append "px" or keep "100%".
                            Dim FormDefaultHeight_temp As Integer = Twips2Pixel(TempTableLayout.FormDefaultHeight)
                            FormDefaultHeight = FormDefaultHeight_temp.ToString
                        End If

                        ' The file is opened before the inner Try so that Finally always closes
                        ' it, even when writing the layout throws. Such an exception is logged,
                        ' and the loop continues with the next name.
                        XMLInit(IO.Path.Combine(_outputPath, "TableLayouts\" & TempTableLayout.Name.ToString & ".xml"))
                        Try

                        Dim Options As String = String.Empty
                        Dim CustomOptions As String = String.Empty
                        Dim Text As String = String.Empty
                        Dim TextParserRequest As String = String.Empty

                        ' A layout without a table writes no TableLayout element, leaving its file
                        ' without one.
                        If Not TempTableLayout.Table Is Nothing Then
                            Text = TempTableLayout.Table.Title
                            Try
                                ' Reading Options can throw on the COM side. A failure leaves
                                ' Options empty.
                                Options = TempTableLayout.Options.ToString
                            Catch ex As System.Exception

                            End Try
                            'Properties
                            For Each [property] As braraVio.Interop.Data.Property In TempTableLayout.Properties
                                CustomOptions &= [property].Name & "=" & [property].Value.ToString & ";"
                            Next

                            If Not TempTableLayout.Table.TitlePrq Is Nothing Then
                                TextParserRequest = TempTableLayout.Table.TitlePrq.Expression
                                ' A translation title of the layout's table is evaluated into
                                ' TableTitle, and TableTitlePrq is cleared, as for workspaces.
                                If Not String.IsNullOrWhiteSpace(TextParserRequest) AndAlso (TextParserRequest.StartsWith(TRANSLATION_PREFIX)) Then
                                    Text = TempTableLayout.Table.TitlePrq.Evaluate(braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum.orgDbFieldEvalModeUseAngela)
                                    TextParserRequest = String.Empty
                                End If
                            End If

                            'Write To XML File
                            XMLStartElement("TableLayout")
                            ' The attributes follow the start element directly; FormControls and
                            ' ListColumns are its children.
                            XMLAttribute("TableLayout", TempTableLayout.Name)
                            XMLAttribute("TableTitle", Text)
                            XMLAttribute("TableTitlePrq", TextParserRequest)
                            XMLAttribute("TableName", TempTableLayout.Table.Name)
                            XMLAttribute("FormDefaultHeight", FormDefaultHeight)
                            XMLAttribute("Options", Options)
                            XMLAttribute("CustomOptions", CustomOptions)

                            XMLStartElement("FormControls")
                            ' Each control gets its own FormControl element.
                            ' CreateControlAttributes fills it and recurses into sub-forms, using
                            ' this layout's name as the icon prefix.
                            For Each frmControl As braraVio.Interop.Data.FormControl In TempTableLayout.FormControls

                                XMLStartElement("FormControl")
                                CreateControlAttributes(frmControl, TempTableLayout.Name)
                                XMLEndElement()

                            Next
                            XMLEndElement()

                            XMLStartElement("ListColumns")
                            'ListColumns
                            For Each lstColumn As braraVio.Interop.Data.ListColumn In TempTableLayout.ListColumns
                                ' Each list column becomes a Column element carrying header,
                                ' field, image list, width, alignment, parser expression, name,
                                ' options and font expression. A Font child is added when the
                                ' column does not use the default font.
                                XMLStartElement("Column")
                                Dim Width As String = "100%"
                                Dim HeaderText As String = String.Empty
                                Dim Field As String = String.Empty
                                Dim ImageList As String = String.Empty
                                Dim Align As String = "left"
                                Dim ParserRequest As String = String.Empty
                                Dim Name As String = String.Empty
                                Dim colCustomOptions As String = String.Empty
                                Dim fontParserRequest As String = String.Empty

                                Name = lstColumn.Name
                                If Not lstColumn.FontPrq Is Nothing Then
                                    fontParserRequest = lstColumn.FontPrq.Expression
                                End If
                                'Properties
                                For Each [property] As braraVio.Interop.Data.Property In lstColumn.Properties
                                    colCustomOptions &= [property].Name & "=" & [property].Value.ToString & ";"
                                Next

                                Select Case lstColumn.Align
                                    Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignCenter : Align = "center"
                                    Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignLeft : Align = "left"
                                    Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignRight : Align = "right"
                                    Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignUnknown
                                    Case braraVio.Interop.Data.OrgDataAlignEnum.orgDataAlignVCenter
                                End Select

                                Try
                                    If Not lstColumn.ImageList Is Nothing Then
                                        ImageList = lstColumn.ImageList.Name
                                    End If
                                Catch ex As Exception
                                    Debug.WriteLine("Exception in ImageList3 => " & ex.Message)
                                    WriteLog("Error in ImageList3 => " & ex.Message)
                                End Try


                                ' Column widths keep fractions like control sizes do: 2250 twips
                                ' gives "150px" and 2256 gives "150.4px". Zero or less keeps
                                ' "100%".
                                If lstColumn.Width > 0 Then
                                    Dim widthPixels As Double = lstColumn.Width / Global.braraVio.Web.Konfigurationstool.Gui1.Form1.TwipsToPixel
                                    Width = widthPixels.ToString(System.Globalization.CultureInfo.InvariantCulture) & "px"
                                End If

                                If Not lstColumn.Field Is Nothing Then
                                    Field = lstColumn.Field.Name
                                End If

                                If Not lstColumn.HeaderText Is Nothing Then
                                    HeaderText = lstColumn.HeaderText
                                End If

                                If Not lstColumn.ParserRequest Is Nothing Then
                                    ParserRequest = lstColumn.ParserRequest.Expression
                                End If

                                XMLAttribute("HeaderText", HeaderText)
                                XMLAttribute("Field", Field)
                                XMLAttribute("ImageList", ImageList)
                                XMLAttribute("Width", Width)
                                XMLAttribute("Align", Align)
                                XMLAttribute("ParserRequest", ParserRequest)
                                XMLAttribute("Name", Name)
                                XMLAttribute("CustomOptions", colCustomOptions)
                                XMLAttribute("FontPrq", fontParserRequest)

                                XMLAttribute("DefaultFont", lstColumn.DefaultFont.ToString)
                                If Not lstColumn.DefaultFont Then
                                    XMLStartElement("Font")
                                    XMLAttribute("FaceName", lstColumn.Font.FaceName.ToString)
                                    XMLAttribute("Bold", lstColumn.Font.Bold.ToString)
                                    XMLAttribute("Color", lstColumn.Font.Color.ToString)
                                    XMLAttribute("Italic", lstColumn.Font.Italic.ToString)
                                    XMLAttribute("Size", lstColumn.Font.Size.ToString)
                                    XMLAttribute("Underline", lstColumn.Font.Underline.ToString)
                                    XMLEndElement()
                                End If
                                XMLEndElement()
                            Next
                            XMLEndElement()

                            XMLEndElement()
                        End If
                        Catch ex As Exception
                            WriteLog("Exception:" & vbCrLf & ex.Message.ToString & vbCrLf & ex.StackTrace.ToString)
                        Finally
                            XMLClose()
                        End Try

                    End If

                Next
            Catch ex As Exception
                ' An exception before a layout's file is opened ends the whole loop, so the remaining
                ' layouts of this pass are not written.
                WriteLog("Exception:" & vbCrLf & ex.Message.ToString & vbCrLf & ex.Source.ToString & vbCrLf & ex.StackTrace.ToString)
            End Try
        Else
        End If
    End Sub

    ''' <summary>
    ''' Creates the shared XMLobj writer on strFilename, deleting any existing file first. It writes
    ''' UTF-16 through UnicodeEncoding and indents by four spaces. A previous writer is replaced
    ''' without being closed, so each XMLInit must be paired with XMLClose before the next file is
    ''' opened.
    ''' </summary>
    Private Sub XMLInit(ByVal strFilename As String)
        Dim uniEncoder As New System.Text.UnicodeEncoding
        If IO.File.Exists(strFilename) Then
            IO.File.Delete(strFilename)
        End If
        XMLobj = New System.Xml.XmlTextWriter(strFilename, uniEncoder)
        XMLobj.Formatting = Xml.Formatting.Indented
        XMLobj.Indentation = 4
    End Sub

    ''' <summary>
    ''' Closes the writer, which also ends any elements still open. It then forces a garbage
    ''' collection and waits for finalizers before the next file or step begins.
    ''' </summary>
    Private Sub XMLClose()
        XMLobj.Close()
        XMLobj = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Starts a child of the current element. Each call must be matched by one XMLEndElement, and
    ''' the pairs must nest.
    ''' </summary>
    Private Sub XMLStartElement(ByVal Title As String)
        XMLobj.WriteStartElement(Title)
    End Sub

    Private Sub XMLEndElement()
        XMLobj.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Adds an attribute to the element most recently started. It must come before that element's
    ''' first child or text, or the writer throws.
    ''' </summary>
    Private Sub XMLAttribute(ByVal Title As String, ByVal Value As String)
        XMLobj.WriteAttributeString(Title, Value)
    End Sub

#Region "OpenDatabaseInDesignMode"
    ''' <summary>
    ''' Opens the database named in the text boxes with no admin rights and switches to design mode,
    ''' the same mode StartImport uses before reading layouts. Any error is shown in a message box.
    ''' </summary>
    Private Sub OpenDatabaseInDesignMode()
        _data = New braraVio.Interop.Data.Application()
        'Beschreibungstext ändern...
        Me.Cursor = Cursors.WaitCursor
        Me.txtHinweis.Text = My.Resources.Strings.noticeStart
        Me.txtHinweis.Refresh()
        Me.lblProgressBar.Value = 0
        Me.lblProgressBar.Maximum = 0
        'disable the button to export
        Me.btnGo.Enabled = False
        Try
            _data.OpenDatabase(Me.txtDatenbank.Text, Me.txtBenutzer.Text, Me.txtKennwort.Text, braraVio.Interop.DbServer.OrgDbAdminRightsEnum.orgDbAdminRightsNo)
            _data.Mode = braraVio.Interop.Data.OrgDataModeEnum.orgDataModeDesign
        Catch ex As System.Exception
            MsgBox(ex.Message)
        Finally
            _data = Nothing
        End Try
        Me.Cursor = Cursors.Default

    End Sub
#End Region

#Region "Status"
    ''' <summary>
    ''' Shows a hint in the status strip. The focus and hover handlers call it, and ClearStatus
    ''' empties it again.
    ''' </summary>
    Private Sub UpdateStatus(ByVal message As String)
        lblToolStatus.Text = message
    End Sub

    ''' <summary>
    ''' Stores a setting as a string value under the tool's key in HKEY_CURRENT_USER. Errors are
    ''' shown in a message box instead of being raised.
    ''' </summary>
    Private Function SaveSettings(ByVal settingName As String, ByVal value As Object) As Boolean
        Try
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\braraVio Software\braraVio WEB 2010 Konfigurationstool\", settingName, value, Microsoft.Win32.RegistryValueKind.String)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads a setting from the same key. orgDB falls back to the default database path when its
    ''' value is missing or empty, and other names fall back to an empty string. Registry.GetValue
    ''' returns Nothing when the key itself is missing, and Form1_Load then keeps the text box as it
    ''' is.
    ''' </summary>
    Private Function ReadSettings(ByVal settingName As String) As Object
        Dim ret As Object = Nothing
        Try
            ' The default database path is the common application data folder cut at "\braraVio
            ' Software\" with defaultDatabase appended. If that segment is missing, IndexOf
            ' returns -1, Substring throws, and the catch makes every setting, not only orgDB,
            ' return Nothing.
            Dim defaultDbPath As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData.Substring(0, My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData.IndexOf("\braraVio Software\")) & defaultDatabase
            Select Case settingName
                Case "orgDB"
                    ret = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\braraVio Software\braraVio WEB 2010 Konfigurationstool\", settingName, defaultDbPath)
                    If String.IsNullOrEmpty(CStr(ret)) Then
                        ret = defaultDbPath
                    End If
                Case Else
                    ret = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\braraVio Software\braraVio WEB 2010 Konfigurationstool\", settingName, String.Empty)
            End Select

        Catch ex As System.Exception

        End Try
        Return ret
    End Function

    'Konvertiert Twips zu Pixel => Twips/15
    Private Function Twips2Pixel(Twips As Integer) As Integer
        Dim pixels As Integer = 0
        Dim twipsPerPixel As Integer = TwipsToPixel
        Try
            ' Floors the division to whole pixels: 1500 twips gives 100 and 1514 still gives 100.
            ' Negative input floors downward, so -1 gives -1, and every caller tests for a
            ' positive value first.
            pixels = CInt(Math.Floor(Twips / twipsPerPixel))
        Catch ex As System.Exception

        End Try
        Return pixels
    End Function


    ''' <summary>
    ''' Appends a line to the on-screen log. WriteLogFile later saves the whole text box, so
    ''' everything logged here also ends up in the log file.
    ''' </summary>
    Private Sub WriteLog(ByVal strText As String)
        txtAusgabe.AppendText(strText & vbCrLf)
    End Sub

    ''' <summary>
    ''' Advances the bar by one and restarts at zero when the maximum is reached. With Maximum 3,
    ''' successive calls give 1, 2, 3, 1, 2.
    ''' </summary>
    Private Sub UpdateProgressbar()
        If lblProgressBar.Value = lblProgressBar.Maximum Then
            lblProgressBar.Value = 0
        End If
        lblProgressBar.Value += 1
    End Sub
#End Region

#Region "Clickevents"
    ''' <summary>
    ''' Checks that the output folder and display name are filled, builds _outputPath from them,
    ''' saves the four settings and starts StartImport on a separate thread so the form stays
    ''' responsive. IsBackground lets the process end when the form closes, even while the export is
    ''' running.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Me.lblProgressBar.Value = 0

        If txtOutput.Text.Trim.Length = 0 Then
            MsgBox(My.Resources.Strings.txtOutputError, MsgBoxStyle.Critical)
            Return
        End If

        If String.IsNullOrEmpty(Me.txtDatabaseName.Text) Then
            MsgBox(My.Resources.Strings.txtDatabaseNameError, MsgBoxStyle.Critical)
            Return
        End If

        _outputPath = IO.Path.Combine(txtOutput.Text, txtDatabaseName.Text)

        SaveSettings("orgDB", txtDatenbank.Text)
        SaveSettings("orgUser", txtBenutzer.Text)
        SaveSettings("orgOutput", txtOutput.Text)
        SaveSettings("orgName", txtDatabaseName.Text)

        Dim safeToImport As Boolean = True
        If safeToImport Then
            Dim protokollThread As New Threading.Thread(AddressOf StartImport)
            protokollThread.IsBackground = True
            protokollThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a database file and fills the display name from the file name without its
    ''' extension, so "Sales.odb" gives "Sales".
    ''' </summary>
    Private Sub btnOpenFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        Dim dlg As New System.Windows.Forms.OpenFileDialog
        With dlg
            .InitialDirectory = Me.txtDatenbank.Text
            .RestoreDirectory = True
            .Filter = "braraVio Datenbank (*.odb)|*.odb|Alle Dateien (*.*)|*.*"
            .Title = My.Resources.Strings.odbBrowseTitle
            If (.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                txtDatenbank.Text = .FileName
                Dim tempDatabaseName As New System.IO.FileInfo(.FileName)
                txtDatabaseName.Text = tempDatabaseName.Name.Replace(tempDatabaseName.Extension, "")
            End If
        End With
    End Sub

    ''' <summary>
    ''' The folder picker is rooted at the desktop and opens at the current output folder. The
    ''' choice is taken only when the user confirms it.
    ''' </summary>
    Private Sub btnSelectOutputDirectory_Click(sender As Object, e As EventArgs) Handles btnSelectOutputDirectory.Click
        Dim ctrl As New System.Windows.Forms.FolderBrowserDialog
        With ctrl
            .RootFolder = Environment.SpecialFolder.Desktop
            .SelectedPath = txtOutput.Text
            .Description = My.Resources.Strings.folderBrowserDescription
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtOutput.Text = .SelectedPath
            End If
        End With
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

#End Region

    ''' <summary>
    ''' Decides whether the opened database may be exported and whether generic mode applies.
    ''' E-license types pass at once, with bGeneric True. Otherwise the "OSWEBCL" license must log
    ''' in. On success, bGeneric becomes True if that license or the first license has the "GNR"
    ''' feature, or if a separate "GNR" license logs in. On failure, errorString receives a German
    ''' message. A Nothing database returns False and leaves both ByRef values unchanged.
    ''' </summary>
    Private Function CheckLicense(ByVal database As braraVio.Interop.DbServer.Database, ByRef errorString As String, ByRef bGeneric As Boolean) As Boolean
        Dim ret As Boolean

        Dim ErrString As String = String.Empty

        If Not database Is Nothing Then
            ret = False
            If database.LicenseType = braraVio.Interop.DbServer.OrgDbLicenseEnum.orgDbLicenseELicense _
            Or database.LicenseType = braraVio.Interop.DbServer.OrgDbLicenseEnum.orgDbLicenseLimitedELicense Then
                ret = True
                bGeneric = True
            Else
                ' Resume Next lets Item and Login fail without throwing. Each On Error statement
                ' also resets Err, so Err.Number after Login reflects only that call.
                On Error Resume Next
                Dim Lizenz As braraVio.Interop.DbServer.License = database.Licenses.Item("OSWEBCL")
                If Not Lizenz Is Nothing Then
                    On Error Resume Next
                    Lizenz.Login()
                    ' Each listed Err.Number selects its own message suffix. Any other code is
                    ' shown in hexadecimal, so -1 would appear as "0xFFFFFFFF".
                    Select Case Err.Number
                        Case 0
                            ret = True
                        Case -2147217343
                            ErrString = " besitzt die falsche Seriennummer!"
                        Case -2147217364
                            ErrString = " stimmt in der Version nicht mit der Datenbanklizenz überein!"
                        Case -2147217357
                            ErrString = " ist für Sie nicht freigeschaltet!"
                        Case -2147217352
                            ErrString = " ist am " & CStr(Lizenz.ValidUntil) & " abgelaufen!"
                        Case Else
                            ErrString = " liefert den Fehler 0x" & Hex(Err.Number) & " beim Anmelden!"
                    End Select

                    If ret = True Then
                        If Lizenz.HasFeature("GNR") = True Then
                            bGeneric = True
                        Else
                            If database.Licenses.Item(0).HasFeature("GNR") = True Then
                                bGeneric = True
                            End If
                        End If

                        If bGeneric = False Then
                            On Error Resume Next
                            Dim GlobalLizenz As braraVio.Interop.DbServer.License = database.Licenses.Item("GNR")
                            If Not (GlobalLizenz Is Nothing) Then 'Vorhandensein überprüfen

                                On Error Resume Next
                                GlobalLizenz.Login()
                                Select Case Err.Number
                                    Case 0
                                        bGeneric = True
                                    Case Else
                                End Select
                            End If
                        End If

                    End If
                Else
                    ErrString = " ist nicht vorhanden!" & Chr(34)
                End If

                ' Comparing a String with Nothing treats Nothing as an empty string, so the
                ' message is built whenever a suffix was set. On success, errorString is left as
                ' the caller passed it.
                If ErrString <> Nothing Then errorString = "Die AddOn-Lizenz " & Chr(34) & "OSWEBCL" & Chr(34) & ErrString & " Bitte wenden Sie sich an Ihren Datenbank-Administrator."
            End If
        End If

        Return ret
    End Function

#Region "MainFunction"
    ''' <summary>
    ''' Runs the whole export on the worker thread started by btnGo_Click and sets form controls
    ''' directly. Failures are routed through labels: Fehler2 handles failure to create the
    ''' application, and Fehler handles a failed OpenDatabase. The success path and the error paths
    ''' call Schließen, which re-enables btnGo.
    ''' </summary>
    Private Sub StartImport()
        txtAusgabe.Clear()
        mStart = DateTime.Now
        Me.lblProgressBar.Style = ProgressBarStyle.Marquee
        Me.Cursor = Cursors.WaitCursor
        Me.txtHinweis.Text = My.Resources.Strings.noticeStart
        Me.txtHinweis.Refresh()
        Me.lblProgressBar.Value = 0
        Me.lblProgressBar.Maximum = 0
        Me.btnGo.Enabled = False

        ' These log4net context properties are set on this worker thread, so logger output from
        ' the export carries the user name and database path.
        log4net.LogicalThreadContext.Properties("Username") = Me.txtBenutzer.Text
        log4net.LogicalThreadContext.Properties("Database") = Me.txtDatenbank.Text

        WriteLog("------------------------------------")
        WriteLog("Datenbankpfad: " & txtDatenbank.Text)
        WriteLog("Benutzername: " & txtBenutzer.Text)
        WriteLog("Ausgabepfad: " & txtOutput.Text)
        WriteLog("Anzeigename: " & txtDatabaseName.Text)
        WriteLog("------------------------------------")

        If _debug Then WriteLog("Starte braraVio...")
        ' Until the database is opened, a failure jumps to Fehler2. From the next statement on,
        ' Resume Next stays in effect, so later failing statements are skipped and only the
        ' explicit Err.Number checks react.
        On Error GoTo Fehler2
        _data = New braraVio.Interop.Data.Application()

        If _debug Then WriteLog("Öffne Datenbank...")
        On Error Resume Next
        _data.OpenDatabase(txtDatenbank.Text, txtBenutzer.Text, txtKennwort.Text, braraVio.Interop.DbServer.OrgDbAdminRightsEnum.orgDbAdminRightsNo)

        ' A failed open goes to Fehler, which reports the error and then falls through into
        ' cleanup.
        If Err.Number <> 0 Then GoTo Fehler
        _data.Mode = braraVio.Interop.Data.OrgDataModeEnum.orgDataModeDesign

        ' resulting module settings.
        Dim boExternal As Boolean = False
        Dim boGeneric As Boolean = False
        Dim strErrorMessage As String = String.Empty

        _database = _data.Database

        'Änderung der Lizenzprüfung auf Vorhandensein der Lizenz OSWEBCL. Kurztest kann entfallen, da dies als Lizenz separat
        'Check for OSWEBCL
        If _debug Then WriteLog("Prüfe braraVio Web-Lizenz => OSWEBCL")

        ' When the check fails, the message from CheckLicense is logged, Schließen releases the
        ' objects and re-enables btnGo, and the log file is written before the message box
        ' appears.
        Dim boCheck As Boolean = CheckLicense(_database, strErrorMessage, boGeneric)
        If Not boCheck Then
            'Fehler beim Start
            If _debug Then WriteLog("Es ist ein Fehler beim Öffnen der Datenbank aufgetreten." & vbCrLf & strErrorMessage)
            Me.lblProgressBar.Value = 0
            Me.Cursor = Cursors.Default
            Schließen()
            txtHinweis.Text = My.Resources.Strings.noticeError
            WriteLogFile()
            MsgBox("Es ist ein Fehler beim Öffnen der Datenbank aufgetreten." & vbCrLf & strErrorMessage, MsgBoxStyle.Critical, "braraVio Web - Konfigurationstool")
            Return
        End If

        If _debug Then
            If boGeneric = False Then
                WriteLog("Lizenz: STAT-Lizenz")
            Else
                WriteLog("Lizenz: GNR-Lizenz")
            End If
        End If

        'DefaultSprache für Benutzer setzen, wenn keine gesetzt ist.
        On Error Resume Next
        ' Err is cleared so the later Err.Number check after folder creation sees only errors
        ' raised from here on.
        Err.Clear()
        'Check for Languages
        Dim languageToReset As String = String.Empty
        Dim languageList As New List(Of String)

        _logger.Debug("Checking for translations table")

        Dim tableTranslations As braraVio.Interop.DbServer.Table = Nothing
        ' A Translations table marks a multilingual database. Its columns are examined only when
        ' it has records.
        If _database.Tables.IsItem("Translations") Then
            tableTranslations = _database.Tables("Translations")
        End If


        If tableTranslations IsNot Nothing Then

            WriteLog("Mehrsprachigkeit erkannt")

            If tableTranslations.RecCount > 0 Then

                ' Every column outside the fixed list of technical columns is treated as a
                ' language, in field order. Columns ID, Identifier, NativeString, de and en yield
                ' the languages de and en.
                For Each field As braraVio.Interop.DbServer.Field In tableTranslations.Fields
                    Select Case field.Name
                        Case "ID"
                        Case "Identifier"
                        Case "Description"
                        Case "TechDescription"
                        Case "NativeString"
                        Case "AddOn"
                        Case "AngelegtAm"
                        Case "AngelegtDurch"
                        Case "ModifiziertAm"
                        Case "ModifiziertDurch"
                        Case Else
                            WriteLog("Sprache gefunden: " & field.Name)
                            languageList.Add(field.Name)
                    End Select
                Next

                If languageList.Count > 0 Then
                    ' The export switches the user's "language" property for each language, so
                    ' that property must exist. When it is missing, it is created with the first
                    ' language, and that value is restored at the end. Otherwise its current value
                    ' is remembered for restoring.
                    If Not _database.Users.CurrentUser.PrivateProperties.IsItem("language") Then
                        _database.Users.CurrentUser.PrivateProperties.Create("language", languageList.Item(0))
                        _database.Users.Refresh()
                        languageToReset = languageList.Item(0)
                    Else
                        languageToReset = _database.Users.CurrentUser.PrivateProperties("language").Value
                    End If
                End If
            End If
        End If


        If languageList.Count > 0 Then

            'Start export in foreach
            Dim templateBasePath As String = _outputPath
            ' Each language gets its own output folder, named like "Out\Demo (en)", and a full
            ' pass of ReadODB and WriteTableLayouts. The user's language is switched first, so
            ' evaluated translation expressions yield that language's text.
            For Each language As String In languageList
                WriteLog("Erstelle Template für Sprache: " & language)
                ' If switching the language or creating the folders fails, the remembered language
                ' is restored and the whole export stops. Passes already finished stay on disk.
                If SetLanguageForUser(language) = False OrElse CreateOutputDirectories(language) = False Then
                    ' A blank languageToReset is skipped by SetLanguageForUser itself.
                    SetLanguageForUser(languageToReset)
                    Me.Cursor = Cursors.Default
                    Me.lblProgressBar.Style = ProgressBarStyle.Blocks
                    Schließen()
                    Return
                End If

                WriteLog("braraVio Version: " & _data.Version.ToString)
                Me.txtHinweis.Text = "Bitte warten! Config.xml wird erstellt ..."
                Me.txtHinweis.Refresh()
                Me.Refresh()
                ReadODB(True)
                Me.txtHinweis.Text = "Bitte warten! TableLayouts werden exportiert ..."
                Me.txtHinweis.Refresh()
                WriteTableLayouts()
            Next

            ' Puts back the language the user had before the export, or the one created at its
            ' start.
            If Not String.IsNullOrWhiteSpace(languageToReset) Then
                _database.Users.CurrentUser.PrivateProperties("language").Value = languageToReset
                _database.Users.Refresh()
            End If

        Else
            ' Without languages, the folders are created directly under the _outputPath built by
            ' btnGo_Click.
            If _debug Then WriteLog("Erstelle Ausgangsordner...")

            If Not System.IO.Directory.Exists(_outputPath) Then
                System.IO.Directory.CreateDirectory(_outputPath)
            End If
            If Not System.IO.Directory.Exists(IO.Path.Combine(_outputPath, "TableLayouts")) Then
                System.IO.Directory.CreateDirectory(IO.Path.Combine(_outputPath, "TableLayouts"))
            End If
            If Not System.IO.Directory.Exists(IO.Path.Combine(_outputPath, "ImageLists")) Then
                System.IO.Directory.CreateDirectory(IO.Path.Combine(_outputPath, "ImageLists"))
            End If
            If Not System.IO.Directory.Exists(IO.Path.Combine(_outputPath, "Icons")) Then
                System.IO.Directory.CreateDirectory(IO.Path.Combine(_outputPath, "Icons"))
            End If

            ' The folder calls run under Resume Next, so a failure shows up only here, through
            ' Err.Number.
            If Err.Number <> 0 Then
                On Error GoTo Fehler2
                If _debug Then WriteLog("Fehler beim erstellen der Ausgangsordner.")
                WriteLog(Err.Number & vbCrLf & Err.Description)
                Me.Cursor = Cursors.Default
                Me.lblProgressBar.Style = ProgressBarStyle.Blocks
                Schließen()
                Exit Sub
            End If

            WriteLog("braraVio Version: " & _data.Version.ToString)
            Me.txtHinweis.Text = "Bitte warten! Config.xml wird erstellt ..."
            Me.txtHinweis.Refresh()
            Me.Refresh()
            ReadODB(True)
            Me.txtHinweis.Text = "Bitte warten! TableLayouts werden exportiert ..."
            Me.txtHinweis.Refresh()
            WriteTableLayouts()

        End If

        ' Success path: the hint is cleared, objects are released, and the log is saved before the
        ' final message box. It then jumps past the Fehler block.
        Me.txtHinweis.Text = ""
        Me.txtHinweis.Refresh()
        Schließen()
        WriteLog("Fertig!")
        Me.Cursor = Cursors.Default
        Me.lblProgressBar.Value = 0
        WriteLogFile()
        MsgBox(My.Resources.Strings.noticeDone, MsgBoxStyle.Information, "braraVio Web - Konfigurationstool")
        ' Skips the Fehler block. Fehler itself falls through into cleanup, while Fehler2 resets
        ' the progress bar style itself and exits.
        GoTo cleanup

' Reports the failed open in the hint, the log and a message box. It releases the objects through
' Schließen and saves the log file before cleanup.
Fehler:
        Me.lblProgressBar.Value = 0
        Me.Cursor = Cursors.Default
        Me.txtHinweis.Text = "Es ist ein Fehler aufgetreten !"
        Me.txtHinweis.Refresh()

        Dim ErrNumber As String = String.Empty
        Dim ErrString As String = "ErrorNumber: " & Err.Number.ToString & vbNewLine & Err.Description
        If _debug Then WriteLog("Es ist ein Fehler beim Öffnen der Datenbank aufgetreten. " & ErrNumber & " -> " & ErrString)
        Schließen()
        WriteLogFile()
        MsgBox("Es ist ein Fehler beim Öffnen der Datenbank aufgetreten." & vbCrLf & ErrNumber & vbCrLf & vbCrLf & ErrString, MsgBoxStyle.Critical, "braraVio Web - Konfigurationstool")

cleanup:
        Me.lblProgressBar.Style = ProgressBarStyle.Blocks
        _data = Nothing

        Exit Sub

' Reports an error that reached this label through On Error GoTo, saves the log and releases the
' objects. It resets the cursor and bar itself.
Fehler2:
        If _debug Then WriteLog("Es ist ein schwerwiegender Fehler aufgetreten. " & Err.Number.ToString & " -> " & Err.Description)
        WriteLogFile()
        MsgBox("Es ist ein schwerwiegender Fehler aufgetreten." & vbCrLf & vbCrLf & Err.Number.ToString & vbCrLf & Err.Description)
        Me.Cursor = Cursors.Default
        Me.lblProgressBar.Style = ProgressBarStyle.Blocks
        Schließen()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Sets the current user's "language" private property and refreshes the users, so later
    ''' evaluations use it. A blank language returns True without changing anything. Failures are
    ''' logged, with the COM error code when there is one, and return False.
    ''' </summary>
    Private Function SetLanguageForUser(ByVal language As String) As Boolean
        If String.IsNullOrWhiteSpace(language) Then
            Return True
        End If
        Try
            _database.Users.CurrentUser.PrivateProperties("language").Value = language
            _database.Users.Refresh()
            Return True
        Catch ex As Exception
            WriteLog("Fehler beim Setzen der aktiven Sprache " & language)
            If TypeOf ex Is Runtime.InteropServices.COMException Then
                Dim comException As System.Runtime.InteropServices.COMException = CType(ex, System.Runtime.InteropServices.COMException)
                WriteLog(comException.ErrorCode & " / " & comException.Message)
                comException = Nothing
            Else
                WriteLog(ex.Message)
            End If
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Points _outputPath at the language folder, so output "Out", name "Demo" and language "en"
    ''' give "Out\Demo (en)". It creates that folder with its TableLayouts, ImageLists and Icons
    ''' subfolders. The change holds for every writer that runs afterwards. Any failure is logged
    ''' and returns False.
    ''' </summary>
    Private Function CreateOutputDirectories(ByVal language As String) As Boolean
        Try
            _outputPath = IO.Path.Combine(txtOutput.Text, txtDatabaseName.Text & " (" & language & ")")
            WriteLog("Erstelle Ausgangsordner: " & _outputPath)
            If Not System.IO.Directory.Exists(_outputPath) Then
                System.IO.Directory.CreateDirectory(_outputPath)
            End If
            WriteLog("Erstelle Ausgangsordner: " & IO.Path.Combine(_outputPath, "TableLayouts"))
            If Not System.IO.Directory.Exists(IO.Path.Combine(_outputPath, "TableLayouts")) Then
                System.IO.Directory.CreateDirectory(IO.Path.Combine(_outputPath, "TableLayouts"))
            End If
            WriteLog("Erstelle Ausgangsordner: " & IO.Path.Combine(_outputPath, "ImageLists"))
            If Not System.IO.Directory.Exists(IO.Path.Combine(_outputPath, "ImageLists")) Then
                System.IO.Directory.CreateDirectory(IO.Path.Combine(_outputPath, "ImageLists"))
            End If
            WriteLog("Erstelle Ausgangsordner: " & IO.Path.Combine(_outputPath, "Icons"))
            If Not System.IO.Directory.Exists(IO.Path.Combine(_outputPath, "Icons")) Then
                System.IO.Directory.CreateDirectory(IO.Path.Combine(_outputPath, "Icons"))
            End If

            Return True
        Catch ex As Exception
            WriteLog("Fehler beim Erstellen der Ausgangsordner.")
            WriteLog(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Saves the on-screen log text as one file per run. A failure only shows a message box and
    ''' does not stop the caller.
    ''' </summary>
    Private Sub WriteLogFile()
        Try
            Dim fileInfo As New System.IO.FileInfo(txtDatenbank.Text)

            Dim logFolder As String = IO.Path.Combine(fileInfo.DirectoryName, "Logs")
            Dim subFolder As String = IO.Path.Combine(fileInfo.DirectoryName, "Logs/braraVioWeb")
            ' One log per run, stored next to the database under Logs/braraVioWeb. The time uses
            ' hyphens because Windows file names cannot contain colons, e.g. "Exportprotokoll vom
            ' 2000-01-31 14-05-09.log".
            Dim logFile As String = IO.Path.Combine(fileInfo.DirectoryName, System.IO.Path.Combine("Logs/braraVioWeb", "Exportprotokoll vom " & Date.Now.ToString("yyyy-MM-dd HH-mm-ss") & ".log"))
            If Not System.IO.Directory.Exists(logFolder) Then
                System.IO.Directory.CreateDirectory(logFolder)
            End If
            If Not System.IO.Directory.Exists(subFolder) Then
                System.IO.Directory.CreateDirectory(subFolder)
            End If
            IO.File.WriteAllText(logFile, txtAusgabe.Text)
        Catch ex As Exception
            MsgBox("Fehler beim schreiben der Log-Datei." & vbCrLf & ex.Message, MsgBoxStyle.Critical, "braraVio Web - Log-Datei")
        End Try

    End Sub
    ''' <summary>
    ''' Converts the image at its own size, without scaling.
    ''' </summary>
    Private Sub SaveIconAsPng(ByVal strFile As String)
        SaveIconAsPng(strFile, 0, 0)
    End Sub
    ''' <summary>
    ''' Converts the image at strFile to a PNG next to it, at the path with ".ico" replaced by
    ''' ".png", so "Icons\A.ico" becomes "Icons\A.png". It reads the file as an icon first, then as
    ''' any image. It makes the background transparent and scales to x by y only when both are
    ''' positive. Any failure is swallowed and no PNG is written. The source file is left for the
    ''' caller to delete.
    ''' </summary>
    Private Sub SaveIconAsPng(ByVal strFile As String, ByVal x As Integer, ByVal y As Integer)
        Dim ic As System.IO.FileStream = Nothing
        Dim result As System.Drawing.Bitmap = Nothing
        Try
            Dim icon As System.Drawing.Icon = Nothing
            Try
                icon = New System.Drawing.Icon(strFile)
                result = icon.ToBitmap()
            Catch ex As Exception
                result = CType(System.Drawing.Image.FromFile(strFile), System.Drawing.Bitmap)
            End Try
            If icon IsNot Nothing Then icon.Dispose()

            result.MakeTransparent()
            If x > 0 And y > 0 Then
                Dim original As System.Drawing.Bitmap = result
                result = New System.Drawing.Bitmap(original, New Size(x, y))
                original.Dispose()
            End If
            result.RotateFlip(System.Drawing.RotateFlipType.RotateNoneFlipNone)
            Dim newFileName As String = strFile.Replace(".ico", ".png")

            result.Save(newFileName, System.Drawing.Imaging.ImageFormat.Png)
        Catch ex As Exception
            Dim tmp As String = String.Empty

        Finally
            If Not result Is Nothing Then
                result.Dispose()
            End If
            If Not ic Is Nothing Then
                ic.Flush()
                ic.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Drops the COM references and forces a collection so they are released, then re-enables
    ''' btnGo. Every exit path of StartImport goes through here.
    ''' </summary>
    Private Sub Schließen()
        _data = Nothing
        _server = Nothing
        XMLobj = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
        'enable the button
        Me.btnGo.Enabled = True
    End Sub


#Region "ReadODB"
    ''' <summary>
    ''' Writes config.xml for the current _outputPath: the Config block, the default and user fonts,
    ''' in generic mode the workspace groups, and the database properties prefixed "OSWEBCL_". In
    ''' generic mode it first exports every image list as PNG files. It clears _table_layouts and
    ''' refills it through the workspaces, which decides what WriteTableLayouts writes next.
    ''' StartImport always passes True.
    ''' </summary>
    Private Sub ReadODB(ByVal generic As Boolean)
        If Not _data Is Nothing Then
            _table_layouts.Clear()
            'Reading ImageList.ldb (COM => ActivityX files)
            If generic Then
                Try
                    'Try to read COM-Values (ImageList)
                    If _logger.IsDebugEnabled Then _logger.Debug("Exporting imagelists")
                    'Write To XML File
                    Try
                        For Each imageList As braraVio.Interop.Data.ImageList In _data.ImageLists
                            Dim TempImageList As mscomctl.ImageList = imageList
                            ' ListImages is 1-based. Each image is saved under its index and
                            ' copied under its key, so image 2 with key "save" in list "Tools"
                            ' gives Tools_2.png and Tools_save.png. Both .ico files are deleted
                            ' after conversion.
                            For i As Integer = 1 To TempImageList.ListImages.Count
                                WriteLog("Imagelist: " & imageList.Name)
                                If Not System.IO.Directory.Exists(IO.Path.Combine(_outputPath, "ImageLists\")) Then
                                    System.IO.Directory.CreateDirectory(IO.Path.Combine(_outputPath, "ImageLists\"))
                                End If


                                Dim iconPathNumber As String = IO.Path.Combine(_outputPath, "ImageLists\" & imageList.Name & "_" & i.ToString & ".ico")
                                Dim iconPathKey As String = IO.Path.Combine(_outputPath, "ImageLists\" & imageList.Name & "_" & TempImageList.ListImages.Item(i).Key & ".ico")
                                imageList.SaveImage(i, iconPathNumber)
                                System.IO.File.Copy(iconPathNumber, iconPathKey, True)
                                Try
                                    SaveIconAsPng(iconPathNumber)
                                    SaveIconAsPng(iconPathKey)
                                Catch ex As Exception
                                    Dim tmp As String = String.Empty
                                End Try

                                System.IO.File.Delete(iconPathNumber)
                                System.IO.File.Delete(iconPathKey)
                            Next

                        Next
                    Catch ex As Exception
                        If _logger.IsErrorEnabled Then
                            _logger.Error("Exception while exporting imagelists", ex)
                        End If

                    End Try

                Catch ex As System.Runtime.InteropServices.COMException

                End Try

            End If

            XMLInit(IO.Path.Combine(_outputPath, "config.xml"))
            Dim TableLayout As braraVio.Interop.Data.TableLayout = Nothing
            Dim Forms As braraVio.Interop.Data.FormControl = Nothing
            Dim Workspace As braraVio.Interop.Data.Workspace = Nothing

            'generic Funktion
            Dim GenericStr As String = "false"
            ' The Static element is the inverse of the flag: generic True writes "false".
            If Not generic Then
                GenericStr = "true"
            End If


            '-------------------------------------------------------------
            '#2 xml-Config schreiben
            XMLobj.WriteComment("braraVio Web 2.0 - Config.xml")

            XMLStartElement("braraVioWebClient")
            'Mail Versandart
            Dim tmp_MailMethod As String = "self"
            ' Index 0 (local mail program) keeps "self", 1 gives "smtplocal" and 2 gives
            ' "smtpauth", matching the order in which Form1_Load adds the items.
            If ddlMail.SelectedIndex = 1 Then tmp_MailMethod = "smtplocal"
            If ddlMail.SelectedIndex = 2 Then tmp_MailMethod = "smtpauth"

            WriteLog("Schreibe Konfigurations-Elemente")
            XMLStartElement("Config")
            XMLobj.WriteElementString("Database", Me.txtDatenbank.Text.Trim)
            XMLobj.WriteElementString("Version", _data.Version.ToString)
            XMLobj.WriteElementString("Date", Date.Now.ToString)
            XMLobj.WriteElementString("Static", GenericStr)
            ' SelectViewWidth is converted from twips to floored pixels, like the frame sizes.
            XMLobj.WriteElementString("SelectViewWidth", Twips2Pixel(_data.SelectViewWidth).ToString)
            XMLobj.WriteElementString("MailMethod", tmp_MailMethod)
            XMLobj.WriteElementString("MailHost", txtMailHost.Text)
            XMLobj.WriteElementString("MailPort", txtMailPort.Text)
            XMLobj.WriteElementString("MailUsername", txtMailUsername.Text)
            XMLobj.WriteElementString("MailPassword", txtMailPassword.Text)
            XMLEndElement()

            'Standardschriften
            WriteLog("Schreibe Standard-Schriften")
            XMLStartElement("DefaultFonts")
            'EditableFont
            XMLStartElement("EditableFont")
            ' WriteElementString takes strings. Size, bold, color and the other non-string values
            ' are converted implicitly, so True becomes "True".
            XMLobj.WriteElementString("Family", _data.DefaultFonts.EditableFont.FaceName)
            XMLobj.WriteElementString("Size", _data.DefaultFonts.EditableFont.Size)
            XMLobj.WriteElementString("Bold", _data.DefaultFonts.EditableFont.Bold)
            XMLobj.WriteElementString("Color", _data.DefaultFonts.EditableFont.Color)
            XMLobj.WriteElementString("Italic", _data.DefaultFonts.EditableFont.Italic)
            XMLobj.WriteElementString("Underline", _data.DefaultFonts.EditableFont.Underline)
            XMLEndElement()
            'ListFont
            XMLStartElement("ListFont")
            XMLobj.WriteElementString("Family", _data.DefaultFonts.ListFont.FaceName)
            XMLobj.WriteElementString("Size", _data.DefaultFonts.ListFont.Size)
            XMLobj.WriteElementString("Bold", _data.DefaultFonts.ListFont.Bold)
            XMLobj.WriteElementString("Color", _data.DefaultFonts.ListFont.Color)
            XMLobj.WriteElementString("Italic", _data.DefaultFonts.ListFont.Italic)
            XMLobj.WriteElementString("Underline", _data.DefaultFonts.ListFont.Underline)
            XMLEndElement()
            'StaticFont
            XMLStartElement("StaticFont")
            XMLobj.WriteElementString("Family", _data.DefaultFonts.StaticFont.FaceName)
            XMLobj.WriteElementString("Size", _data.DefaultFonts.StaticFont.Size)
            XMLobj.WriteElementString("Bold", _data.DefaultFonts.StaticFont.Bold)
            XMLobj.WriteElementString("Color", _data.DefaultFonts.StaticFont.Color)
            XMLobj.WriteElementString("Italic", _data.DefaultFonts.StaticFont.Italic)
            XMLobj.WriteElementString("Underline", _data.DefaultFonts.StaticFont.Underline)
            XMLEndElement()
            'DynamicFont
            XMLStartElement("DynamicFont")
            XMLobj.WriteElementString("Family", _data.DefaultFonts.DynamicFont.FaceName)
            XMLobj.WriteElementString("Size", _data.DefaultFonts.DynamicFont.Size)
            XMLobj.WriteElementString("Bold", _data.DefaultFonts.DynamicFont.Bold)
            XMLobj.WriteElementString("Color", _data.DefaultFonts.DynamicFont.Color)
            XMLobj.WriteElementString("Italic", _data.DefaultFonts.DynamicFont.Italic)
            XMLobj.WriteElementString("Underline", _data.DefaultFonts.DynamicFont.Underline)
            XMLEndElement()
            XMLEndElement()

            WriteLog("Schreibe Benutzer-Schriften")
            'User Fonts
            XMLStartElement("UserFonts")
            For Each font As braraVio.Interop.Data.Font In _data.Fonts
                ' Each user font becomes an element named after the font, with the same six
                ' children as the default fonts.
                XMLStartElement(font.Name)
                XMLobj.WriteElementString("Family", font.FaceName)
                XMLobj.WriteElementString("Size", font.Size)
                XMLobj.WriteElementString("Bold", font.Bold)
                XMLobj.WriteElementString("Color", font.Color)
                XMLobj.WriteElementString("Italic", font.Italic)
                XMLobj.WriteElementString("Underline", font.Underline)
                XMLEndElement()
            Next
            XMLEndElement()
            '-------------------------------------------------

            If generic Then
                ' Workspace groups, their workspaces and therefore every table layout name in
                ' _table_layouts come only from this generic-mode block.
                XMLStartElement("WorkSpaceGroups")
                For Each WorkspaceGroup As braraVio.Interop.Data.WorkspaceGroup In _data.WorkspaceGroups
                    Me.lblProgressBar.Maximum += 2
                    Me.lblProgressBar.Value += 1
                    WriteLog("WorkspaceGroup: " & WorkspaceGroup.Name)
                    Me.Refresh()

                    XMLStartElement("WorkSpaceGroup")
                    Dim Title As String = WorkspaceGroup.Name
                    ' The title falls back to the group name when it is blank. A translation title
                    ' may replace it further down.
                    If Not String.IsNullOrWhiteSpace(WorkspaceGroup.Title) Then
                        Title = WorkspaceGroup.Title
                    End If

                    Dim Permission As String = ""
                    Dim CustomOptions As String = String.Empty
                    Dim TitlePrq As String = String.Empty
                    Dim Name As String = WorkspaceGroup.Name


                    If Not WorkspaceGroup.TitlePrq Is Nothing Then
                        TitlePrq = WorkspaceGroup.TitlePrq.Expression
                        ' Here the evaluated translation replaces the Title attribute, while Name
                        ' keeps the group's identifier.
                        If Not String.IsNullOrWhiteSpace(TitlePrq) AndAlso (TitlePrq.StartsWith(TRANSLATION_PREFIX)) Then
                            Title = WorkspaceGroup.TitlePrq.Evaluate(braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum.orgDbFieldEvalModeUseAngela)
                            TitlePrq = String.Empty
                        End If
                    End If

                    'Properties
                    For Each [property] As braraVio.Interop.Data.Property In WorkspaceGroup.Properties
                        CustomOptions &= [property].Name & "=" & [property].Value.ToString & ";"
                    Next

                    'Gruppen Permmission
                    If Not WorkspaceGroup.Permission Is Nothing Then
                        Permission = WorkspaceGroup.Permission.Name
                    End If
                    XMLAttribute("Title", Title)
                    XMLAttribute("Name", Name)
                    XMLAttribute("Permission", Permission)
                    XMLAttribute("TitlePrq", TitlePrq)
                    XMLAttribute("CustomOptions", CustomOptions)

                    XMLStartElement("WorkSpaces")

                    If WorkspaceGroup.Workspaces.Count > 0 Then
                        _logger.Debug("Group has Workspaces")
                        For Each Workspace In WorkspaceGroup.Workspaces
                            WriteWorkspace(Workspace)
                        Next
                    End If

                    'End WorkSpaces
                    XMLEndElement()

                    'End WorkSpaceGroup
                    XMLEndElement()
                Next

                ' Forces a collection and waits for finalizers once all groups and workspaces are
                ' written, before the remaining elements follow.
                GC.Collect()
                GC.WaitForPendingFinalizers()

                'End WorkSpaceGroups
                XMLEndElement()
            End If


            XMLStartElement("OSWEBCL")
            Try
                For Each prop As braraVio.Interop.DbServer.Property In _data.Database.Properties
                    Dim propName As String = prop.Name
                    Dim propValue As String = prop.Value

                    ' A database property named "OSWEBCL_Theme" with value "blue" becomes the
                    ' child element Theme with text blue. A failure while reading the properties
                    ' is swallowed, and the OSWEBCL element is still closed.
                    If prop.Name.StartsWith("OSWEBCL_") Then
                        XMLobj.WriteElementString(prop.Name.Replace("OSWEBCL_", ""), prop.Value)
                        WriteLog("Property """ & prop.Name & """ found.")
                    End If
                Next
            Catch ex As Exception

            End Try
            XMLEndElement()

            'Close Config
            XMLEndElement()

            ' The root element was closed just before, so closing the writer completes config.xml.
            XMLClose()
        End If
    End Sub
#End Region

    Sub datei_schreiben()
        Dim Name As String = "lala"
        Dim file As String = System.IO.Path.Combine(_outputPath, System.IO.Path.Combine("Layouts", Name & ".aspx"))
        If IO.File.Exists(file) Then
            IO.File.Delete(file)
        End If
        Dim stream2 As New System.IO.FileStream(file, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write)
        Dim stWriter As New System.IO.StreamWriter(stream2)
        stWriter.WriteLine("")
        stWriter.Close()
        stream2.Close()
    End Sub
#End Region
#End Region


    ''' <summary>
    ''' On closing, the selected profile index goes to the application settings (-1 when none is
    ''' selected) and the four connection values go to the registry.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        My.Settings.SelectedList = CStr(cboSettings.SelectedIndex)
        SaveSettings("orgDB", txtDatenbank.Text)
        SaveSettings("orgUser", txtBenutzer.Text)
        SaveSettings("orgOutput", txtOutput.Text)
        SaveSettings("orgName", txtDatabaseName.Text)
    End Sub

    ''' <summary>
    ''' Fills the mail list, restores the registry values into the text boxes, formats the version
    ''' label, loads the saved profiles and reselects the last one. Selecting mail index 0 raises
    ''' ddlMail_SelectedIndexChanged, which sets the read-only states and disables cross-thread call
    ''' checks before any export thread can start.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Log that the configuration tool was started
        If _logger.IsInfoEnabled Then _logger.Info("Konfiguration started")

        'Anzeigename
        Me.UpdateStatus(My.Resources.Strings.formLoad)

        'Company
        Me.Label5.Text = My.Application.Info.Copyright
        'MailProvider

        Me.ddlMail.Items.Clear()
        Me.ddlMail.Items.Add("Lokales E-Mail Programm")
        Me.ddlMail.Items.Add("SMTP ohne Authentifizierung")
        Me.ddlMail.Items.Add("SMTP mit Authentifizierung")
        Me.ddlMail.SelectedIndex = 0

        Dim strDB As String = CStr(ReadSettings("orgDB"))
        Dim strUser As String = CStr(ReadSettings("orgUser"))
        Dim strOutput As String = CStr(ReadSettings("orgOutput"))
        Dim strName As String = CStr(ReadSettings("orgName"))

        ' A Nothing value, from a missing key or a failed read, leaves the designer text in place.
        If Not strDB Is Nothing Then Me.txtDatenbank.Text = strDB
        If Not strUser Is Nothing Then Me.txtBenutzer.Text = strUser
        If Not strOutput Is Nothing Then Me.txtOutput.Text = strOutput
        If Not strName Is Nothing Then Me.txtDatabaseName.Text = strName

        Me.lblVersion.Text = String.Format(Me.lblVersion.Text, My.Application.Info.Version.ToString)

        LoadProfilesFromConfig()
        InitResource()
        ' Restoring the index raises cboSettings_SelectedIndexChanged, which overwrites the
        ' registry values just loaded with the chosen profile's values. LoadProfilesFromConfig
        ' must run first so the items exist.
        If Not String.IsNullOrEmpty(My.Settings.SelectedList) Then
            cboSettings.SelectedIndex = CInt(My.Settings.SelectedList)
        End If

    End Sub

    Private Sub InitResource()
        Me.btnGo.Text = My.Resources.Strings.btnGo
    End Sub

    Private Sub ddlMail_Enter(sender As Object, e As EventArgs) Handles ddlMail.Enter
        Me.UpdateStatus(My.Resources.Strings.ddlMailEnter)
    End Sub

    ''' <summary>
    ''' Index 0 locks all four mail fields, 1 unlocks host and port, and 2 also unlocks user name
    ''' and password.
    ''' </summary>
    Private Sub ddlMail_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlMail.SelectedIndexChanged

        Me.txtMailHost.ReadOnly = True
        Me.txtMailPort.ReadOnly = True
        Me.txtMailUsername.ReadOnly = True
        Me.txtMailPassword.ReadOnly = True

        If Me.ddlMail.SelectedIndex > 0 Then
            Me.txtMailHost.ReadOnly = False
            Me.txtMailPort.ReadOnly = False
        End If
        If Me.ddlMail.SelectedIndex > 1 Then
            Me.txtMailUsername.ReadOnly = False
            Me.txtMailPassword.ReadOnly = False
        End If

        ' With the checks off, StartImport can set control properties directly from its worker
        ' thread.
        Control.CheckForIllegalCrossThreadCalls = False
    End Sub

    Private Sub txtDatabaseName_Enter(sender As Object, e As EventArgs) Handles txtDatabaseName.Enter
        Me.UpdateStatus(My.Resources.Strings.txtDatabaseNameEnter)
    End Sub

    Private Sub txtOutput_Enter(sender As Object, e As EventArgs) Handles txtOutput.Enter
        Me.UpdateStatus(My.Resources.Strings.txtOutputEnter)
    End Sub

    Private Sub ClearStatus()
        lblToolStatus.Text = String.Empty
    End Sub

    Private Sub btnGo_MouseHover(sender As Object, e As EventArgs) Handles btnGo.MouseHover
        UpdateStatus(My.Resources.Strings.btnGoStatus)
    End Sub

    Private Sub btnGo_MouseLeave(sender As Object, e As EventArgs) Handles btnGo.MouseLeave
        ClearStatus()
    End Sub

    Private Sub rdGeneric_MouseHover(sender As Object, e As EventArgs)
        UpdateStatus(My.Resources.Strings.rdGenericMouseOver)
    End Sub

    Private Sub rdGeneric_MouseLeave(sender As Object, e As EventArgs)
        ClearStatus()
    End Sub

    Private Sub rdStatic_MouseHover(sender As Object, e As EventArgs)
        UpdateStatus(My.Resources.Strings.rdStaticMouseOver)
    End Sub

    Private Sub rdStatic_MouseLeave(sender As Object, e As EventArgs)
        ClearStatus()
    End Sub


    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves the current inputs as a profile. The first profile that matches either the database
    ''' and export paths or the display name is offered for update, and Cancel aborts the whole
    ''' save. Without a match, a new profile is added. The list is then saved, reloaded into the
    ''' combo box, and the display name is shown.
    ''' </summary>
    Private Sub btnSaveSettings_Click(sender As Object, e As EventArgs) Handles btnSaveSettings.Click

        Dim CurrentProfile As Profile = Nothing
        For Each p As Profile In _profiles
            If p.DatabasePath = txtDatenbank.Text AndAlso p.ExportPath = txtOutput.Text Then
                If MsgBox("Es existiert bereits eine Vorlage für die aktuelle Datenbank. Möchten Sie die gespeicherte Vorlage aktualisieren?", MsgBoxStyle.OkCancel, "Vorlage speichern/aktualisieren.") = MsgBoxResult.Ok Then
                    CurrentProfile = p
                    Exit For
                Else
                    Exit Sub
                End If
            End If
            If p.DatabaseName = txtDatabaseName.Text Then
                If MsgBox("Es existiert bereits eine Vorlage für den aktuellen Anzeigenamen. Möchten Sie die gespeicherte Vorlage aktualisieren?", MsgBoxStyle.OkCancel, "Vorlage speichern/aktualisieren.") = MsgBoxResult.Ok Then
                    CurrentProfile = p
                    Exit For
                Else
                    Exit Sub
                End If
            End If
        Next

        If CurrentProfile IsNot Nothing Then
            CurrentProfile.DatabaseName = txtDatabaseName.Text
            CurrentProfile.DatabasePath = txtDatenbank.Text
            CurrentProfile.ExportPath = txtOutput.Text
        Else
            Dim p As New Profile
            p.DatabaseName = txtDatabaseName.Text
            p.DatabasePath = txtDatenbank.Text
            p.ExportPath = txtOutput.Text
            _profiles.Add(p)
        End If

        SaveProfilesToConfig()
        LoadProfilesFromConfig()
        cboSettings.Text = txtDatabaseName.Text
    End Sub

    ''' <summary>
    ''' Serializes the profile list to XML, encrypts it and stores it in the ExportList setting,
    ''' then saves the settings at once. The key literal must match the one in
    ''' LoadProfilesFromConfig, or saved profiles cannot be read back.
    ''' </summary>
    Public Sub SaveProfilesToConfig()
        My.Settings.ExportList = Common.Crypto.Enigma.Encrypt(Me.XMLSerialize(Of List(Of Profile))(_profiles), "ENCRYPTION_KEY_PLACEHOLDER")
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Profiles held in memory. Saving writes this list, loading replaces it, and the combo box
    ''' items are rebuilt from it.
    ''' </summary>
    Private _profiles As New List(Of Profile)

    ''' <summary>
    ''' Decrypts and deserializes ExportList into _profiles, then rebuilds the combo box items from
    ''' the display names. An empty setting keeps the current list. Any failure is logged as a
    ''' warning and leaves _profiles as it was.
    ''' </summary>
    Public Sub LoadProfilesFromConfig()
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Loading saved profiles from configuration file")
            Dim list As String = My.Settings.ExportList
            If Not String.IsNullOrEmpty(list) Then
                _profiles = Me.XMLDeSerialize(Of List(Of Profile))(Common.Crypto.Enigma.Decrypt(list, "ENCRYPTION_KEY_PLACEHOLDER"))
            End If
            cboSettings.Items.Clear()
            If Not _profiles Is Nothing Then
                For Each profile As Profile In _profiles
                    cboSettings.Items.Add(profile.DatabaseName)
                Next
            End If

        Catch ex As Exception
            If _logger.IsWarnEnabled Then
                _logger.Warn("Exception while loading saved profiles from configuration")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Copies the matching profile's paths and name into the text boxes. With duplicate names the
    ''' last match wins, and no match changes nothing.
    ''' </summary>
    Public Sub LoadSelectedProfile(dbName As String)
        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Loading selected profile => {0}", dbName)
            If Not _profiles Is Nothing Then
                For Each profile As Profile In _profiles
                    If profile.DatabaseName = dbName Then
                        txtOutput.Text = profile.ExportPath
                        txtDatabaseName.Text = profile.DatabaseName
                        txtDatenbank.Text = profile.DatabasePath
                    End If
                Next
            End If

        Catch ex As Exception
            If _logger.IsWarnEnabled Then
                _logger.Warn("Exception while loading profile")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Deserializes XML text as type T by writing it to a temporary file and reading it back
    ''' through XmlSerializer. The result is returned as Object, and the caller's assignment
    ''' converts it.
    ''' </summary>
    Public Function XMLDeSerialize(Of T)(value As String) As Object
        Dim file As String = System.IO.Path.GetTempFileName()
        System.IO.File.WriteAllText(file, value)

        Dim serial As New System.Xml.Serialization.XmlSerializer(GetType(T))
        Dim stream As New IO.FileStream(file, IO.FileMode.Open)
        Dim result As Object = serial.Deserialize(stream)
        stream.Close()
        IO.File.Delete(file)
        Return result
    End Function


    ''' <summary>
    ''' Serializes Obj as type T into a temporary file and returns the file's contents as text, then
    ''' deletes the file.
    ''' </summary>
    Public Function XMLSerialize(Of T)(ByVal Obj As Object) As String
        Dim tempFile As String = System.IO.Path.GetTempFileName
        Dim serial As New System.Xml.Serialization.XmlSerializer(GetType(T))
        Dim stream As New IO.FileStream(tempFile, IO.FileMode.Create)
        serial.Serialize(stream, Obj)
        stream.Close()
        Dim str As String = IO.File.ReadAllText(tempFile)
        IO.File.Delete(tempFile)
        Return str
    End Function

    ''' <summary>
    ''' A right-click removes the profile whose display name equals the combo text and clears the
    ''' selection. The list is then saved and reloaded, also when nothing matched.
    ''' </summary>
    Private Sub cboSettings_MouseDown(sender As Object, e As MouseEventArgs) Handles cboSettings.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim selectedProfile As Profile = Nothing
            For Each profile As Profile In _profiles
                If profile.DatabaseName = cboSettings.Text Then
                    selectedProfile = profile
                    Exit For
                End If
            Next

            If selectedProfile IsNot Nothing Then
                _profiles.Remove(selectedProfile)
                cboSettings.SelectedIndex = -1
            End If
            SaveProfilesToConfig()
            LoadProfilesFromConfig()
        End If
    End Sub

    ''' <summary>
    ''' Every selection change, including the one Form1_Load restores, loads the profile with that
    ''' display name.
    ''' </summary>
    Private Sub cboSettings_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSettings.SelectedIndexChanged
        LoadSelectedProfile(cboSettings.Text)
    End Sub

End Class
