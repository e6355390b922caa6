/*
 * A WPF window for editing the SMTP mail account of a tenant or of a database user, optionally the
 * CSTM variant. On construction it loads an _Account, clones it as a snapshot, and binds the
 * window and the account through an anonymous DataContext. Edits change the live account, and
 * IsAccountDirty compares it field by field with the snapshot to enable saving and to prompt on
 * cancel. The password box only ever shows a random placeholder, so _isPasswordChanged decides
 * whether the typed password or the stored hash gets saved or used for a test mail. Save, cancel
 * and exit all go through SaveSetting, which rethrows so each command handler reports the error.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using log4net;

using braraVio.Interop.DbServer;

using _Account = braraVio.Components.HTMLEMails.Setting.Account;
using _GlobalConst = braraVio.Components.HTMLEMails.Setting.GlobalConst;

namespace braraVio.Components.HTMLEMails.GUI
{
    public partial class AccountDialog : Window, IDataErrorInfo
    {
        #region 0. Properties, Member

        /// <summary>
        /// Every catch block in the class writes the method name and exception message through this
        /// logger.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Kept so that toggling CSTM can rebuild the account against the same database.
        /// </summary>
        private Database _odb;

        /// <summary>
        /// Either the user passed in or, when that was null, the database's current user.
        /// </summary>
        private User _user;

        /// <summary>
        /// Aktueller Account
        /// </summary>
        private _Account _account;

        /// <summary>
        /// Ursprungliche Account
        /// </summary>
        private _Account _startAccount;

        /// <summary>
        /// Passwort-Änderung
        /// </summary>
        private bool _isPasswordChanged;

        /// <summary>
        /// Holds the last connection-type label read or chosen. It is one of the ConnectionTypes
        /// strings, which SetConnectionType maps back onto StartTls and UseSsl.
        /// </summary>
        private string _connectionType;

        /// <summary>
        /// The test-mail address, checked by the indexer and handed to Mailer.SendTestMail. It
        /// starts empty, so the Length check in the indexer never meets null.
        /// </summary>
        public string Recipient { get; set; } = string.Empty;

        #endregion

        #region 1. Constructors, Destructors, Initialization

        /// <summary>
        /// accountType is compared as text against "User" and "Tenant".
        /// </summary>
        public AccountDialog(string accountType, Database odb, User user = null, bool isCstm = false)
        {
            ClassInitialize(accountType, odb, user, isCstm);
        }

        #endregion

        #region 2. Methods

        /// <summary>
        /// The order matters here. The account has to exist before DataContext is set so
        /// SelectedAccount refers to it, and InitializeControls reads the account's type and hash.
        /// TbnCSTM_Checked calls this again to rebuild everything.
        /// </summary>
        private void ClassInitialize(string accountType, Database odb, User user, bool isCstm)
        {
            InitializeComponent();
            InitializeGlobalVariables(accountType, odb, user, isCstm);
            // Bindings reach dialog properties through MyDialog and account fields through
            // SelectedAccount. Because this object is fixed, a replaced _account only becomes
            // visible through a new DataContext.
            DataContext = new
            {
                MyDialog = this,
                SelectedAccount = _account
            };
            InitializeControls();
        }

        /// <summary>
        /// User Interface initialisieren
        /// </summary>
        private void InitializeControls()
        {
            PreviewKeyDown += new KeyEventHandler(HandleEsc);

            // For any type other than "Tenant" or "User", the title from the XAML stays unchanged.
            switch(_account.Type)
            {
                case "Tenant":
                    Title = _GlobalConst.AccountDialogTitle + " (Mandant)";
                    break;
                case "User":
                    if(_account.IsCstm)
                    {
                        Title = _GlobalConst.AccountDialogTitle + " (CSTM Benutzer)";
                    }
                    else
                    {
                        Title = _GlobalConst.AccountDialogTitle + " (Benutzer)";
                    }
                    break;
            }

            // Setting Password raises PasswordChanged, which marks the placeholder as a change and
            // encrypts it into the account. The next line clears that flag again.
            TxtPassword.Password = GetRandomString(_account.OSFM_PasswordHash);
            _isPasswordChanged = false;

        }

        /// <summary>
        /// GlobalVariables initialisieren
        /// </summary>
        private void InitializeGlobalVariables(string accountType, Database odb, User user, bool isCstm = false)
        {
            _odb = odb;
            IsCstm = isCstm;
            _user = user ?? odb.Users.CurrentUser;
            // This is set before DataContext is assigned, which matters because the property has
            // no change notification and bindings read it only once.
            UserVisibility = accountType == "User" ? Visibility.Visible : Visibility.Collapsed;

            bool isAsGroundValue = true; //GroundValueのアカウント時はtrue
            _account = new _Account(accountType, odb, _user, isCstm, isAsGroundValue);
            // This snapshot is the baseline for IsAccountDirty. Its hash is also what gets
            // restored when the password was not edited.
            _startAccount = (_Account)_account.Clone();
        }

        /// <summary>
        /// Einstellung wurde geändert
        /// </summary>
        private bool IsAccountDirty()
        {
            // With no account the result is false. The connection type is compared through its
            // label, so with StartTls true a change to UseSsl alone does not count as dirty: both
            // states map to "TLS, wenn möglich".
            bool result = false;
            if (_account != null)
            {
                result =
                    _isPasswordChanged ||
                    _account.EMail != _startAccount.EMail ||
                    _account.DisplayName != _startAccount.DisplayName ||
                    _account.MailServer != _startAccount.MailServer ||
                    _account.UserName != _startAccount.UserName ||
                    _account.Port != _startAccount.Port ||
                    GetConnectionType(_account) != GetConnectionType(_startAccount) ||
                    _account.IgnoreInvalidCert != _startAccount.IgnoreInvalidCert ||
                    _account.SmtpAuthMethod != _startAccount.SmtpAuthMethod ||
                    _account.Domain != _startAccount.Domain;
            }
            return result;
        }

        /// <summary>
        /// Save Configuration
        /// </summary>
        private bool SaveSetting()
        {
            // Returns true on success. On failure it logs and rethrows, so the calling command's
            // catch block shows the message.
            try
            {
                // An unchanged password keeps the stored hash, not the placeholder's.
                if (!_isPasswordChanged)
                {
                    _account.OSFM_PasswordHash = _startAccount.OSFM_PasswordHash;
                }
                _account.Save();
                MessageBox.Show("Daten wurden gespeichert!", _GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
                return true;
            }
            catch (Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
                throw;
            }
        }

        /// <summary>
        /// 設定値を返す
        /// </summary>
        private string GetConnectionType(_Account account)
        {
            // StartTls takes precedence: StartTls=true with UseSsl=true still gives "TLS, wenn
            // möglich". The labels must match the ConnectionTypes entries exactly for the combo
            // box to show a selection.
            string connectedType = string.Empty;
            if(account.StartTls)
            {
                connectedType = "TLS, wenn möglich";
            }
            else
            {
                connectedType = account.UseSsl ? "SSL" : "Keine Verschlüsselung";
            }
            return connectedType;
        }

        /// <summary>
        /// ConnectionTypeを設定する
        /// </summary>
        private void SetConnectionType(ref _Account account)
        {
            // Choosing TLS sets only StartTls and leaves UseSsl as it was. Any other label clears
            // StartTls and sets UseSsl only for "SSL", so an unknown label behaves like no
            // encryption.
            if(_connectionType == "TLS, wenn möglich")
            {
                account.StartTls = true;
            }
            else
            {
                account.StartTls = false;
                account.UseSsl = _connectionType == "SSL";
            }
        }

        /// <summary>
        /// Dummy-Passwort wird gemacht
        /// </summary>
        private string GetRandomString(string password)
        {
            // An empty hash gives an empty string, so the box stays blank. Otherwise Next(6, 12)
            // gives a length from 6 to 11, cut from the 32-digit hex form of a fresh GUID. That
            // length has nothing to do with the real password.
            string strResult = "";
            if(password.Length > 0)
            {
                Random random = new Random(Guid.NewGuid().GetHashCode());
                int passwordLength = random.Next(6, 12);
                strResult = Guid.NewGuid().ToString("n").Substring(0, passwordLength);
            }
            return strResult;
        }

        #endregion

        #region 3. WorkFlow

        #region 3.1 接続タイプ

        #region １） Property

        /// <summary>
        /// The getter recomputes the label from the account on every read and caches it. The setter
        /// stores the chosen label and then writes it into the account.
        /// </summary>
        public string ConnectionType
        {
            get
            {
                _connectionType = GetConnectionType(_account);
                return _connectionType;
            }
            set
            {
                _connectionType = value;
                SetConnectionType(ref _account);
            }
        }

        /// <summary>
        /// A new list is built on each read, and its order is the display order.
        /// </summary>
        public List<string> ConnectionTypes
        {
            get
            {
                return new List<string>
                {
                    "TLS, wenn möglich" ,
                    "Keine Verschlüsselung",
                    "SSL"
                };
            }
        }

        #endregion

        #region ２）Control

        #endregion

        #endregion

        #region 3.2 認証方法

        #region １） Property

        /// <summary>
        /// Offered in this order, with "Auto" first.
        /// </summary>
        public List<string> SmtpAuthMethods
        {
            get
            {
                return new List<string>
                {
                    "Auto",
                    "LOGIN" ,
                    "PLAIN",
                    "CRAM-MD5",
                    "NTLM"
                };
            }
        }

        #endregion

        #region ２） Control

        /// <summary>
        /// Once any method is selected, this forces the domain text box's binding to write its
        /// current text to the source.
        /// </summary>
        private void CboSmtpAuthMethods_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if((sender as ComboBox).SelectedValue != null)
            {
                TxtDomain.GetBindingExpression(TextBox.TextProperty).UpdateSource();
            }
        }

        #endregion

        #endregion

        #region 3.3 表示

        #region １） Property

        /// <summary>
        /// The label names the opposite of the current state. While IsCstm is false it offers the
        /// CSTM account, and while it is true it offers the regular one.
        /// </summary>
        public string TbnCSTM_Content
        {
            get 
            { 

                if(!IsCstm)
                {
                    return "CSTM-E-Mail-Konto";
                }
                else
                {
                    return "E-Mail-Konto";
                }
            }
        }

        // CSME ユーザ使用フラグ
        public bool IsCstm { get; set; }

        #endregion

        #region ２） Control

        /// <summary>
        /// The handler compares the text with the decrypted starting password, so retyping the
        /// original clears the flag. Every change, placeholders included, is encrypted into the
        /// account. That is why save and test restore the starting hash when the flag is false.
        /// </summary>
        private void TxtPassword_PasswordChanged(object sender, RoutedEventArgs e)
        {
            var pass = (PasswordBox)sender;
            _isPasswordChanged = pass.Password != Setting.StringCipher.Decrypt(_startAccount.OSFM_PasswordHash);
            _account.OSFM_PasswordHash = Setting.StringCipher.Encrypt(pass.Password);
        }

        private void HandleEsc(object sender, KeyEventArgs e)
        {

        }

        /// <summary>
        /// Flips the flag and rebuilds the account of the same type for the other CSTM state, along
        /// with a new snapshot, DataContext and placeholder. Edits to the previous account are not
        /// carried over.
        /// </summary>
        private void TbnCSTM_Checked(object sender, RoutedEventArgs e)
        {
            IsCstm = !IsCstm;
            ClassInitialize(_account.Type, _odb, _user, IsCstm);
        }

        #endregion

        #endregion

        #region 3.4 ユーザー

        #region １） Property

        public Visibility UserVisibility { get; set; }

        #endregion

        #region  ２）Control

        #endregion

        #endregion

        #region 3.5 名前

        #region １） Property

        /// <summary>
        /// A user account shows the user's name with "Unbekannt" when FullName is null. Any other
        /// type shows the Name and OrgName fields of the account's tenant table.
        /// </summary>
        public string CurrentTenantDBUser
        {
            get
            {

                if(_account.Type == "User")
                {
                    return "Datenbank-Benutzer: " + _user.Name + " (" + (_user.FullName ?? "Unbekannt") + ")";
                }
                else
                {
                    return string.Format("Mandant: {0} ({1})", _account.TenantTable.Fields["Name"].Value, _account.TenantTable.Fields["OrgName"].Value);
                }
            }
        }
        #endregion

        #region ２）Control

        #endregion

        #endregion

        #region 3.6 メールアドレス

        #region １） Property

        /// <summary>
        /// 検証
        /// </summary>
        public string this[string columnName]
        {
            
            // This is the IDataErrorInfo check, and only "Recipient" is checked. For example,
            // "abc" gives the message, while an empty string gives null, so the field may stay
            // blank. Every other column returns null.
            get
            {
                string result = null;
                if(columnName == "Recipient")
                {
                    var validator = new EmailAddressAttribute();
                    if(!validator.IsValid(Recipient) && Recipient.Length > 0)
                    {
                        result = "Bitte geben Sie eine gültige E-Mail-Adresse ein.";
                    }
                }
                return result;
            }
        }

        #endregion

        #region ２）Control

        #endregion

        #endregion

        #region 3.7 SMTPサーバ

        #endregion

        #region 3.8 SMTPポート番号

        #region １） Property

        /// <summary>
        /// There is never an object-level error; errors come only per property, through the
        /// indexer.
        /// </summary>
        public string Error => null;

        #endregion

        #region ２）Control

        /// <summary>
        /// Builds the text as it would read with the typed input inserted at the caret, and blocks
        /// the input unless that text is all digits. For example, "25" plus "a" gives "25a", so
        /// Handled is true and the key is rejected.
        /// </summary>
        private void NumberValidationTextBox(object sender, TextCompositionEventArgs e)
        {
            Regex regex = new Regex("^[0-9]+$");
            e.Handled = !regex.IsMatch((sender as TextBox).Text.Insert((sender as TextBox).SelectionStart, e.Text));
        }

        #endregion

        #endregion

        #endregion

        #region 4. 編集

        private void SaveCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // WPF asks this again as input changes, so Save is enabled only while something
            // differs from the snapshot.
            e.CanExecute = IsAccountDirty();
        }

        private void SaveCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                #region //Passwordを更新
                // If the password was not edited, SaveSetting puts the starting hash back. This way
                // the placeholder from the password box is never saved.
                if (_isPasswordChanged)
                {
                    _account.OSFM_PasswordHash = Setting.StringCipher.Encrypt(TxtPassword.Password);
                }
                #endregion

                // After a successful save, the snapshot is rebuilt from the same type, database,
                // user and CSTM flag with AsGroundValue false. Later dirty checks compare against
                // it, and a fresh placeholder with the flag reset starts a clean editing state.
                if (SaveSetting())
                {
                    // 今回使用したインスタンスを表示
                    _startAccount = new _Account(
                                        _startAccount.Type,     // アカウント種別
                                        _startAccount.Odb,      // DBオブジェクト
                                        _startAccount.User,     // ユーザーオブジェクト
                                        _startAccount.IsCstm,   // CSTM
                                        false                   // AsGroundValue
                                        );

                    TxtPassword.Password = GetRandomString(_account.OSFM_PasswordHash);
                    _isPasswordChanged = false;
                }
            }
            catch (Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
                MessageBox.Show(ex.Message, _GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
            }

        }

        private void CancelCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        private void CancelCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // The user is asked only when something changed. Yes saves and No discards, and
                // the window closes either way. If the save throws, the catch shows the error and
                // the window stays open.
                if(IsAccountDirty())
                {
                    if(MessageBox.Show("Die Einstellung wurde geändert. Wollen Sie es speichern?",
                                        _GlobalConst.TitlePrefix, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes)
                    {
                        SaveSetting();
                    }
                }
                Close();
            }
            catch(Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
                MessageBox.Show(ex.Message, _GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        private void ExitCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        private void ExitCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                // Unlike cancel, exit saves pending changes without asking.
                if(IsAccountDirty())
                {
                    SaveSetting();
                }
                Close();
            }
            catch(Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
                MessageBox.Show(ex.Message, _GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        #endregion

        #region 6. メール送信

        #region １）Control

        private bool IsValidEmailAddress(string mmailAddress)
        {
            var validator = new EmailAddressAttribute();
            return validator.IsValid(mmailAddress);
        }

        /// <summary>
        /// The check reads the text boxes directly instead of the account. A domain is required
        /// only while its box is enabled, and both addresses must pass EmailAddressAttribute.
        /// </summary>
        private void SendTestMailCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            //Test Mail 送信時にアカウント設定のメールアドレスが未入力の場合、JSON生成時にFetsStringのnull判定を通らないためにエラーによる送信不可対応
            e.CanExecute = IsValidEmailAddress(TxtMailAddress.Text)
                      && TxtServer.Text.Length > 0
                      && TxtPort.Text.Length > 0
                      && (!TxtDomain.IsEnabled || TxtDomain.Text.Length > 0)
                      && IsValidEmailAddress(TxtRecipient.Text);
        }

        private void SendTestMailCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Failure is signalled in two ways: a non-empty ErrorDescription after SendTestMail,
            // or an exception, which is handled in the catch.
            Mailer mailer = new Mailer();
            bool isSendEmailFailed = false;
            string emailSendTestResult = string.Empty;
            try
            {

                Mouse.OverrideCursor = Cursors.Wait;

                #region 1.//Passwordを更新
                // This matches the save path, so the test uses the stored hash unless the password
                // was actually edited.
                if (_isPasswordChanged)
                {
                    _account.OSFM_PasswordHash = Setting.StringCipher.Encrypt(TxtPassword.Password);
                }
                else
                {
                    _account.OSFM_PasswordHash = _startAccount.OSFM_PasswordHash;
                }
                #endregion

                #region 2.//メール送信
                mailer.SendTestMail(_account, Recipient);
                isSendEmailFailed = isSendEmailFailed || mailer.ErrorDescription.Length > 0;
                emailSendTestResult += mailer.ErrorDescription;
                #endregion

                // The cursor is reset before any message box, and again in the catch, so the wait
                // cursor never outlasts the attempt.
                Mouse.OverrideCursor = null;

                if (isSendEmailFailed)
                {
                    MessageBox.Show("Test-Mail konnte leider nicht gesendet werden!" + Environment.NewLine +
                    emailSendTestResult + Environment.NewLine,
                    _GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Warning);
                }
                else
                {
                    MessageBox.Show("Test-Mail wurde erfolgreich gesendet!",
                        _GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
                }
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
                MessageBox.Show(ex.Message, _GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        #endregion

        #endregion
    }
}
