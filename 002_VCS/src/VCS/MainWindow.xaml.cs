/*
 * A WPF window drives a COM card-scanning SDK. A start button creates the COM object from a fixed
 * class ID, then initialises it with either a typed serial code or no serial, passing the window
 * handle. Scan buttons write an image to the next free numbered JPEG path on the desktop, then
 * pick a fresh path. Recognition uses a charset chosen from the list the SDK reports. Each SDK
 * call returns an integer shown as its return-code enum name, and ending or closing uninitialises
 * the SDK and releases the object.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Runtime.InteropServices;
using System.IO;
using WCSDK2;

namespace VCS
{
    /// <summary>
    /// MainWindow.xaml 的互動邏輯
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Stays null until a start button creates the object, and is set back to null by End or
        /// Close; the scan, calibrate, charset and recognise handlers do nothing while it is null.
        /// </summary>
        private WCSDK2.IApplication m_App = null;
        public MainWindow()
        {
            InitializeComponent();
            // Fills the path box before any scan, so the first scan already has a target.
            SetScanFileName();
        }
        private void SetScanFileName()
        {
            string strDesktopPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            // Tries 1.jpg, 2.jpg, ... and stops at the first missing name; with 1.jpg and 2.jpg
            // present it picks 3.jpg, and with only 2.jpg present it picks 1.jpg.
            int i = 1;
            while (true)
            {                
                string strFile = strDesktopPath + "\\" + i.ToString()+".jpg";
                if (File.Exists(strFile) == false)
                {
                    tbFile.Text = strFile;
                    break;
                }
                i++;                
            }
        }
        /// <summary>
        /// Stays zero until the window's native source exists; the SDK receives it cast to int.
        /// </summary>
        IntPtr m_hWnd = IntPtr.Zero;
        protected override void OnSourceInitialized(EventArgs e)
        {
            base.OnSourceInitialized(e);
            // The handle exists only once the source is initialised, so reading it in the
            // constructor would give zero.
            m_hWnd = new WindowInteropHelper(this).Handle;
        }
        private void SetErrorMsg(WCSDKDefine.WCS_RTN rtn)
        {
            // Gives the enum member's name, or its digits when the code has no matching member.
            SetMessage( rtn.ToString());
        }
        private void SetMessage(String strMsg)
        {
            tbMsg.Content = "Return Msg: " + strMsg;
        }

        private void BtnStart_Click(object sender, RoutedEventArgs e)
        {            
            SetMessage("");
            int rtn;
            String serailCode;
            if (m_App == null)
            {
                try
                {
                    // If creation throws, the message is shown and the field stays null, so the
                    // next click tries again.
                    m_App = (IApplication)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("D917BB91-F66C-4227-AAD2-FB40DE9C140A")));
                }
                catch
                {
                    MessageBox.Show("WCSDK2W8_CUSTOM.IApplication NOT FOUND, May be Worldcard no install");
                    return;
                }
            }

            // Text shorter than 30 characters stops before InitSDK, but an object created above is
            // kept.
            if (String.IsNullOrEmpty(serailBox.Text) || serailBox.Text.Length < 30) {

                System.Windows.MessageBox.Show("Please input correct serial code.", "Sollano", MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                return;
            }  

            serailCode = serailBox.Text;
          

                rtn = m_App.InitSDK(serailCode, "OEM_CYTEREN", "Your Product Name", (int)m_hWnd);           
                SetErrorMsg((WCSDKDefine.WCS_RTN)rtn);          
        }

        private void BtnStartKeyPro_Click(object sender, RoutedEventArgs e)
        {

            SetMessage("");
            if (m_App == null)
            {
                try
                {
                    m_App = (IApplication)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("D917BB91-F66C-4227-AAD2-FB40DE9C140A")));
                }
                catch
                {
                    MessageBox.Show("WCSDK2W8_CUSTOM.IApplication NOT FOUND, May be Worldcard no install");
                    return;
                }
            }
   
               
            // Initialises without a typed serial.
            int rtn = m_App.InitSDKByKeyPro("OEM_CYTEREN", "Your Product Name", (int)m_hWnd);
            SetErrorMsg((WCSDKDefine.WCS_RTN)rtn);
        }

        private void BtnScan_Click(object sender, RoutedEventArgs e)
        {            
            SetMessage("");
            if (m_App != null)
            {
                // The path is refreshed whatever the result, so a scan that wrote no file leaves
                // the same name chosen again.
                int rtn = m_App.ScanCardtoMemory(1, tbFile.Text);
                SetErrorMsg((WCSDKDefine.WCS_RTN)rtn);
                SetScanFileName();
            }
        }
        private void BtnScanOnWnd_Click(object sender, RoutedEventArgs e)
        {
            SetMessage("");
            if (m_App != null)
            {
                // The target rectangle comes from rcPic's canvas position, with the top moved down
                // by 50. For example, left 10, top 20, width 200 and height 120 give the corners
                // (10,70) and (210,190).
                double x = Canvas.GetLeft(rcPic);
                double y = Canvas.GetTop(rcPic)+50;
                int rtn = m_App.ScanCardtoMemoryOnWnd(1, tbFile.Text, (int)m_hWnd, (int)x, (int)y, (int)(x + rcPic.ActualWidth), (int)(y + rcPic.ActualHeight));
                SetErrorMsg((WCSDKDefine.WCS_RTN)rtn);
                SetScanFileName();
            }
        }
        private void BtnCalibrate_Click(object sender, RoutedEventArgs e)
        {
            if (m_App != null)
            {
                // Unlike the other handlers, this one does not clear the message first.
                int rtn = m_App.CalibrateScanner();
                SetErrorMsg((WCSDKDefine.WCS_RTN)rtn);
            }
        }

        private void BtnEnd_Click(object sender, RoutedEventArgs e)
        {
            SetMessage("");
            if (m_App != null)
            {
                try
                {
                    // The object is released and cleared only if uninitialising does not throw, so
                    // a failed End leaves it in place for the close handler.
                    m_App.UnInitSDK();
                    while (Marshal.ReleaseComObject(m_App) > 0) ;
                    m_App = null;
                    SetMessage("Success End");
                }
                catch
                {
                    SetMessage("Fail");
                }
            }
        }

        private void BtnGetLang_Click(object sender, RoutedEventArgs e)
        {
            if (m_App != null)
            {
                int count = m_App.CharSetCount;
                // Codes are fetched by index from 0 to count-1 and added to the list in that
                // order.
                for (uint i = 0; i < count; i++)
                {
                    UInt16 cs = m_App.get_CharSetInSeq(i);
                    WCSDKDefine.RecogCharset charset = (WCSDKDefine.RecogCharset)cs;
                    cbLang.Items.Add(charset.ToString());
                }
                // Selecting the first entry lets Recognise run without the user picking one.
                if (cbLang.Items.Count > 0)
                    cbLang.SelectedIndex = 0;
            }
        }

        private void BtnRecog_Click(object sender, RoutedEventArgs e)
        {
            SetMessage("");
            if (m_App != null && cbLang.SelectedItem != null)
            {
                // The list holds charset names, or digits for a code the enum lacks; Parse takes both.
                WCSDKDefine.RecogCharset charset = (WCSDKDefine.RecogCharset)Enum.Parse(typeof(WCSDKDefine.RecogCharset), (String)cbLang.SelectedItem);
                String strResult = "";
                // Recognises the card the last scan left in the SDK's memory.
                int rtn = m_App.RecogCardInMemory((UInt16)charset, ref strResult);
                // The box shows whatever text the SDK filled in, even when the return code is an
                // error.
                tbResult.Text = strResult;
                SetErrorMsg((WCSDKDefine.WCS_RTN)rtn);
            }
        }
        
        private void Window_Unloaded(object sender, RoutedEventArgs e)
        {
         }


        private void Window_Closed(object sender, EventArgs e)
        {
            if (m_App != null)
            {
                // Here the calls are not wrapped in try, so an exception from uninitialising
                // propagates out of the close handler.
                m_App.UnInitSDK();
                while (Marshal.ReleaseComObject(m_App) > 0) ;
                m_App = null;
            }
        }

        private void serailBox_PreviewGotKeyboardFocus(object sender, System.Windows.Input.KeyboardFocusChangedEventArgs e)
        {
            // Every time focus returns to the box, its text is emptied and the colour set to
            // black.
            serailBox.Text = "";
            serailBox.Foreground = System.Windows.Media.Brushes.Black;
        }
    }
}
