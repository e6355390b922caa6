/*
 * Shows recognized text and its picture in a dialog built around one scan control, and turns the
 * control's Ok or Cancel event into the text that GetText returns. Callers fill the dialog with
 * ShowText and ShowPicture and then show it. On Ok, the image whose id ShowPicture stored is saved
 * to a temporary JPEG, and its path goes to ScanHelper.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace braraVio.AddOns.VisiCard{
    public partial class Form1 : Form{

        private string _assemblyDir = new System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).DirectoryName.ToString();
        public string _Text;
        public int _PicID;

        public Form1(){
            InitializeComponent();
            directScanControl1.Ok += new DirectScanControl.OkEventHandler(OnOk);
            directScanControl1.Cancel += new DirectScanControl.CancelEventHandler(OnCancel);
            _Text = "";
            // add the assembly directory to the search path
            string sPath = Environment.GetEnvironmentVariable("Path");
            // Appends the assembly folder to this process's Path only when that text is not
            // already in it, so creating Form1 again does not keep growing the variable.
            if (sPath.IndexOf(_assemblyDir) == -1)
            {
                Environment.SetEnvironmentVariable("Path", sPath + ";" + _assemblyDir);
            }
        }
        public void ShowWindow(string sFileName){
             directScanControl1.ShowWindow(sFileName);
        }
        public void ShowPicture(int PicID){
            directScanControl1.ShowPic(PicID);
            // Kept for OnOk, which saves the image with this id.
            _PicID = PicID;
        }
        public void ShowText(string sText){
            directScanControl1.ShowTxt(sText);
        }

        private void directScanControl1_Load(object sender, EventArgs e)
        {
        }
        private void OnCancel(){
            // Cancel clears the text, so GetText returns an empty string after the dialog closes.
            _Text = "";
            this.Close();
        }
        private void OnOk(string text){
            GdPicture.GdPictureImaging obj = GdPictureHelper.GetImagingObject();
            // The picture is saved before the license check, so the picture path is updated on
            // every Ok, with or without a license.
            ScanHelper._PictureName = GdPictureHelper.SavePicture2File(obj, _PicID, ".jpg");
            
            if (LicenseHelper._braraVioAddOnLicenseOK)
            {
                _Text = text;
            }
            else
            {
                _Text = "Achtung! Die Textübergabe ist deaktiviert,\r\nda keine AddOnlizenz '" + LicenseHelper._sLicenseName + "' gefunden wurde!\r\n";
            }
            
            this.Close();
        }
        public string GetText(){
            return _Text;
        }
    }
}
