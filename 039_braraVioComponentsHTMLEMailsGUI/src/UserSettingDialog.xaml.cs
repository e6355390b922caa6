/*
 * Defines a WPF dialog for viewing and saving a user's mail account settings, along with a
 * converter that binds enum values to radio buttons. The constructor loads a UserSettings object,
 * which all command handlers then share. It registers a static dependency property for the account
 * type and sets an anonymous data context that exposes the dialog and the three account objects.
 * Save, exit and cancel all write through SaveSetting, while the test-mail command needs both a
 * valid recipient and a valid sender address.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Globalization;
using System.Reflection;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;
using log4net;
using braraVio.Components.HTMLEMails.Setting;
using braraVio.Interop.DbServer;

namespace braraVio.Components.HTMLEMails.GUI
{
	using GlobalConst = braraVio.Components.HTMLEMails.Setting.GlobalConst;
	/// <summary>
	/// UserSettingDialog.xaml に対する相互作用ロジック
	/// </summary>
	public partial class UserSettingDialog : Window, INotifyPropertyChanged, IDataErrorInfo
	{
		private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		#region フィールド
		/// <summary>
		/// Holds the settings that every handler reads and writes; it stays null until the
		/// constructor has run InitializeGlobalVariables.
		/// </summary>
		private UserSettings _userSettings;
		/// <summary>
		/// Static, so each new dialog re-registers it in UpdateAccountTypeProperty after removing
		/// the registration left by the previous dialog.
		/// </summary>
		private static DependencyProperty AccountTypeProperty;
		#endregion
		#region プロパティ
		public string Recipient { get; set; } = string.Empty;
		#endregion

		#region コンストラクタ
		public UserSettingDialog(Database odb, User user)
		{
			InitializeComponent();
			// Must run before DataContext is built, because the anonymous object reads three
			// accounts from _userSettings.
			InitializeGlobalVariables(odb, user);
			DataContext = new
			{
				This = this,
				TenantAccount = _userSettings.TenantAccount,
				UserAccount = _userSettings.UserAccount,
				CstmUserAccount = _userSettings.CstmUserAccount
			};
			InitializeControls();
		}

		#endregion
		#region INotifyPropertyChanged メンバー

		public event PropertyChangedEventHandler PropertyChanged;

		public void RaisePropertyChanged(string propertyName)
		{
			var handler = PropertyChanged;
			if (handler != null)
				handler(this, new PropertyChangedEventArgs(propertyName));
		}
		#endregion
		#region DependencyProperty
		/// <summary>
		/// The getter copies the dependency property's current value back into _userSettings before
		/// returning it, so the settings always hold whatever the binding last stored.
		/// </summary>
		public AccountTypes AccountType
		{
			get
			{
				_userSettings.AccountType = (AccountTypes)GetValue(AccountTypeProperty);
				return _userSettings.AccountType;
			}
			set
			{
				_userSettings.AccountType = value;
				SetValue(AccountTypeProperty, value);
				RaisePropertyChanged("AccountType");
			}
		}
		#endregion

		public string Error => null;

		/// <summary>
		/// IDataErrorInfo validation checks only Recipient; an empty recipient reports no error, so
		/// the message appears only once text has been typed and does not parse as an address.
		/// </summary>
		public string this[string columnName]
		{
			get
			{
				string result = null;

				if (columnName == nameof(Recipient))
				{
					var mailAddressAttribute = new EmailAddressAttribute();
					if (!mailAddressAttribute.IsValid(Recipient) && Recipient.Length > 0)
						result = "Bitte geben Sie eine gültige E-Mail-Adresse ein.";
				}

				return result;
			}
		}

		#region private
		/// <summary>
		/// 画面に表示するユーザ設定
		/// </summary>
		private void UpdateAccountTypeProperty()
		{
			// ダイアログを再表示したいので
			if (AccountTypeProperty != null)
			{
				RemoveDependency(AccountTypeProperty);
			}
			// Uses the current account type as the default value, and wires OnAccountTypeChanged
			// so that every value change triggers _userSettings.ChangeAccount on the dialog that
			// registered the property.
			AccountTypeProperty =
				DependencyProperty.Register("AccountTypeName",
					typeof(AccountTypes), typeof(UserSettingDialog),
					new FrameworkPropertyMetadata(_userSettings.AccountType, OnAccountTypeChanged));
		}
		//　名前解決用のリストを削除
		private void RemoveDependency(DependencyProperty prop)
		{
			// プロパティが登録されているリストを取得
			// DependencyProperty.RegisteredPropertyListはアセンブリ内部非公開なのでリフレクションで
			object properties = typeof(DependencyProperty).GetField("RegisteredPropertyList", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
			// Registering the same name twice for one owner type throws, so the old property is
			// first taken out of both internal registries through reflection.
			MethodInfo remove = properties.GetType().GetMethod("Remove");
			try
			{
				// プロパティを削除
				remove.Invoke(properties, new DependencyProperty[] { prop });

			}
			catch (TargetInvocationException)
			{
				// A failed removal is only reported to the console, and clean-up then continues
				// with the name table.
				Console.WriteLine("Does not exist in list");
			}

			Hashtable propertyNames = (Hashtable)typeof(DependencyProperty).GetField("PropertyFromName", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);

			object targetEntry = null;
			// The whole table is scanned by value, because the key is internal and cannot be
			// rebuilt here.
			foreach (DictionaryEntry entry in propertyNames)
			{
				if (entry.Value == prop)
				{
					targetEntry = entry.Key;
				}
			}

			if (targetEntry != null)
				propertyNames.Remove(targetEntry);
		}
		private void InitializeGlobalVariables(Database odb, User user)
		{
			_userSettings = new UserSettings(odb, user);
			UpdateAccountTypeProperty();
		}
		private void InitializeControls()
		{
			this.PreviewKeyDown += HandleEsc;
			this.Title = GlobalConst.UserSettingDialogTitle;
		}
		/// <summary>
		/// Returns true after the address source is written and confirmed; on failure it logs and
		/// rethrows, so callers either get true or an exception.
		/// </summary>
		private bool SaveSetting()
		{
			try
			{
				_userSettings.WriteAdressSource();
				MessageBox.Show("Einstellung wurden gespeichert!", GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
				return true;
			}
			catch(Exception ex)
			{
				_logger.Error($"{MethodInfo.GetCurrentMethod().Name}()...{ex.Message}");
				throw;
			}
		}
		private bool IsValidEmailAddress(string mmailAddress)
		{

			var result = new EmailAddressAttribute().IsValid(mmailAddress);

			return result;
		}
		private void OnAccountTypeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			_userSettings.ChangeAccount();
		}

		private void HandleEsc(object sender, KeyEventArgs e)
		{
			if(e.Key == Key.Escape)
			{
				CancelCommand_Executed(sender, null);
			}
		}
		#endregion

		#region CommandBindingsのイベントハンドラ
		/// <summary>
		/// Saving is enabled only while the settings report an unsaved account change.
		/// </summary>
		private void SaveCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			if (_userSettings == null)
			{
				e.CanExecute = false;
				return;
			}
			e.CanExecute = _userSettings.IsAccountChanged;
		}

		private void SaveCommand_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			try
			{
				// ResetAccountType runs only after a successful write, which clears the change
				// flag and disables Save again.
				if (SaveSetting())
					_userSettings.ResetAccountType();
			}
			catch(Exception saveEx)
			{
				_logger.Error($"{MethodInfo.GetCurrentMethod().Name}()...{saveEx.Message}");
				MessageBox.Show(saveEx.Message, GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
			}
		}

		private void ExitCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}
		/// <summary>
		/// Unlike cancel, exit saves pending changes without asking; if the save throws, Close is
		/// skipped and the dialog stays open.
		/// </summary>
		private void ExitCommand_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			try
			{
				if (_userSettings.IsAccountChanged)
					SaveSetting();

				Close();
			}
			catch(Exception exitEx)
			{
				_logger.Error($"{MethodInfo.GetCurrentMethod().Name}()...{exitEx.Message}");
				MessageBox.Show(exitEx.Message, GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
			}
		}
		private void CancelCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}
		/// <summary>
		/// Also reached from the Escape key with null arguments, which this handler does not read.
		/// </summary>
		private void CancelCommand_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			try
			{
				if (_userSettings.IsAccountChanged)
				{
					// Answering No discards the change and closes; answering Yes saves first, and
					// a failed save keeps the dialog open.
					if(MessageBox.Show("Die Einstellung wurde geändert. Wollen Sie es speichern?", GlobalConst.TitlePrefix, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes)
						SaveSetting();
				}
					
				Close();
			}
			catch(Exception cancelEx)
			{
				_logger.Error($"{MethodInfo.GetCurrentMethod().Name}()...{cancelEx.Message}");
				MessageBox.Show(cancelEx.Message, GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
			}
		}

		private void OpenAccountDialogCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}

		/// <summary>
		/// "User" opens the plain user account setup and "CstmUser" opens the custom variant, where
		/// the third argument is true. Any other parameter, including null, falls through to a
		/// message directing the user to tenant administration.
		/// </summary>
		private void OpenAccountDialogCommand_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			var guiDispatcher = new GuiDispatcher();
			switch(e.Parameter as string)
			{
				case "User":
					guiDispatcher.ConfigureUserAccount(_userSettings.Odb, _userSettings.User, false);
					return;
				case "CstmUser":
					guiDispatcher.ConfigureUserAccount(_userSettings.Odb, _userSettings.User, true);
					return;
			}
			MessageBox.Show("Die Konfiguration führen Sie bitte in der Mandantenverwaltung auf dem Reiter Kommunikation durch.", GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
		}

		private void SendTestMailCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			if (_userSettings == null)
			{
				e.CanExecute = false;
				return;
			}
			// Both the typed recipient and the sender address from the settings must pass the same
			// email check before a test mail can be sent.
			e.CanExecute = IsValidEmailAddress(Recipient) && IsValidEmailAddress(_userSettings.EMail);
		}

		private void SendTestMailCommand_Executed(object sender, ExecutedRoutedEventArgs e)
		{

			var mailer = new Mailer();
			try
			{
				Mouse.OverrideCursor = Cursors.Wait;
				mailer.SendTestMail(_userSettings.Account, Recipient);

				// A non-empty ErrorDescription is treated as a failed send, even when SendTestMail
				// returns without throwing.
				var isError = mailer.ErrorDescription.Length > 0;
				var errMessage = mailer.ErrorDescription;

				// The wait cursor is cleared before any message box, and again in the catch, so it
				// never stays set.
				Mouse.OverrideCursor = null;
				if (isError)
					MessageBox.Show($"Test-Mail konnte leider nicht gesendet werden!{Environment.NewLine}{errMessage}{Environment.NewLine}", GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Warning);
				else
					MessageBox.Show($"Test-Mail wurde erfolgreich gesendet!", GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
			}
			catch (Exception testException)
			{
				Mouse.OverrideCursor = null;
				_logger.Error($"{MethodInfo.GetCurrentMethod().Name}()...{testException.Message}");
				MessageBox.Show(testException.Message, GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
			}
		}

		#endregion


	}

	/// <summary>
	/// For radio buttons bound to an enum, the ConverterParameter holds the enum value that the
	/// button represents.
	/// </summary>
	[ValueConversion(typeof(bool), typeof(System.Enum))]
	public class EnumToBool : MarkupExtension, IValueConverter
	{
		public override object ProvideValue(IServiceProvider serviceProvider)
		{
			return this;
		}
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// For example, with value Tenant and parameter Tenant the button is checked; with any
			// other value it is unchecked.
			return parameter.Equals(value);
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// Unchecking returns UnsetValue, so the binding writes nothing back, and only the
			// newly checked button sets the source to its parameter.
			if ((bool)value == false)
				return DependencyProperty.UnsetValue;

			return parameter;
		}
	}
}
