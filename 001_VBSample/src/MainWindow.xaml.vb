' Code-behind for a WPF window that drives a COM scanning SDK through buttons: it starts the SDK,
' scans a card to a file, recognises the card's text, calibrates the scanner and shuts the SDK
' down. Window_Loaded must run first, because it stores the window handle in m_hWnd that the
' start, scan and register calls pass on, and it picks the first free numbered .jpg name on the
' desktop. The start and register handlers create the shared m_App object lazily; scan, calibrate,
' recognise and end do nothing while it is Nothing. Recognition works on the card the last scan
' left in the SDK's memory, so a scan must come before it.
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow

    'Error message mapping

    Public Enum WCS_RTN

        ''' <summary>
        ''' SetErrorMsg shows these names through ToString, so a returned code with no member, such
        ''' as 20, appears as its digits.
        ''' </summary>
        WCSDK_RTN_SUCESS = 0

        WCSDK_SCANNER_INIT_ERROR = 1

        WCSDK_KERNEL_INIT_ERROR = 2

        WCSDK_LICENSE_CODE_ERROR = 3

        WCSDK_RTN_LIB_MISS = 4

        WCSDK_OVER30DAY = 5

        WCSDK_OVER_TIME_LIMIT = 6

        WCSDK_RECOGIN_FAIL = 7

        WCSDK_CANCEL_BY_USER = 8

        WCSDK_SCANNER_DEVICE_NOT_EXIST = 9

        WCSDK_SCANNER_PAPER_NOT_EXIST = 10

        WCSDK_SCANNER_DEVICE_NOT_FOUND = 11

        WCSDK_SCANNER_LIB_LOAD_FAIL = 12

        WCSDK_SCANNER_DRIVER_NOT_INSTALL = 13

        WCSDK_SCANNER_CALIBRATE_NEEDED = 14

        WCSDK_SCANNER_MANAGER_NOT_FOUND = 15

        WCSDK_SCANNER_MANAGER_COM_ERROR = 16

        WCSDK_SCANNER_MODULE_INIT_ERROR = 17

        WCSDK_PRODUCT_NOT_SUPPORT = 18

        WCSDK_SCANNER_BUSY = 19

        WCSDK_SCANNER_SCAN_FINISH = 21

        WCSDK_SCANNER_CALIBRATE_FAIL = 22

        WCSDK_WORLDCARD_NOT_EXIST = 23

        WCSDK_BUSY = 24

        WCSDK_PAPER_JAM = 25

        WCSDK_INTERNEL_ERROR = 26

        WCSDK_CARD_IMAGE_NOT_BE_SCANNED = 27

        WCSDK_KEYPRO_ERR = 28

        WCSDK_REGGED_ERR = 29

    End Enum

    ''' <summary>
    ''' BtnGetLang_Click turns the SDK's charset codes into these names for the list, and
    ''' BtnRecog_Click parses the chosen name back into the code it passes to recognition.
    ''' </summary>
    Public Enum RecogCharset
        PP_CHARSET_CHINESE_AUTO = 4
        PP_CHARSET_CHINESE_TAIWAN = 1028
        PP_CHARSET_CHINESE_PRC = 2052
        PP_CHARSET_CHINESE_HK = 3076
        PP_CHARSET_JAPANESE = 1041
        PP_CHARSET_KOREAN = 1042
        PP_CHARSET_ENGLISH_AUTO = 9
        PP_CHARSET_ENGLISH_USA = 1033
        PP_CHARSET_ENGLISH_UK = 2057
        PP_CHARSET_ENGLISH_AUSTRALIAN = 3081
        PP_CHARSET_ENGLISH_CANADIAN = 4105
        PP_CHARSET_ENGLISH_IRELAND = 6153
        PP_CHARSET_ENGLISH_MEXICO = 16393
        PP_CHARSET_ENGLISH_NORTH_AMERICA = 17417
        PP_CHARSET_ENGLISH_EAST_ASIA = 20489
        PP_CHARSET_ENGLISH_HONGKONG = 21513
        PP_CHARSET_ENGLISH_TAIWAN = 22537
        PP_CHARSET_ENGLISH_PRC = 23561
        PP_CHARSET_ENGLISH_JAPAN = 24585
        PP_CHARSET_ENGLISH_KOREA = 25609
        PP_CHARSET_ENGLISH_SIGA_MALY = 28681
        PP_CHARSET_ENGLISH_SINGAPORE = 29705
        PP_CHARSET_ENGLISH_MALAYSIA = 30729
        PP_CHARSET_ENGLISH_INDONESIA = 31753
        PP_CHARSET_ENGLISH_INDIA = 32777
        PP_CHARSET_ENGLISH_RUSSIA = 33801
        PP_CHARSET_ENGLISH_TURKEY = 34825
        PP_CHARSET_ENGLISH_THAILAND = 35849
        PP_CHARSET_ENGLISH_ARAB = 36873
        PP_CHARSET_ENGLISH_IRAN = 37897
        PP_CHARSET_ENGLISH_IRAG = 38921
        PP_CHARSET_ENGLISH_OMAN = 39945
        PP_CHARSET_ENGLISH_SUDAN = 40969
        PP_CHARSET_ENGLISH_EGYPT = 41993
        PP_CHARSET_GERMAN_AUTO = 7
        PP_CHARSET_GERMAN_GERMANY = 1031
        PP_CHARSET_GERMAN_SWITZERLAND = 2055
        PP_CHARSET_FRENCH_AUTO = 12
        PP_CHARSET_FRENCH_FRANCE = 1036
        PP_CHARSET_FRENCH_CANADA = 3084
        PP_CHARSET_ITALIAN_AUTO = 16
        PP_CHARSET_ITALIAN_ITALY = 1040
        PP_CHARSET_SPANISH_AUTO = 10
        PP_CHARSET_SPANISH_SPAIN = 1034
        PP_CHARSET_SPANISH_MEXICO = 2058
        PP_CHARSET_NORWEGIAN_AUTO = 20
        PP_CHARSET_NORWEGIAN_NORWAY = 1044
        PP_CHARSET_HUNGARIAN_AUTO = 14
        PP_CHARSET_HUNGARIAN_HUNGARY = 1038
        PP_CHARSET_POLISH_AUTO = 21
        PP_CHARSET_POLISH_POLAND = 1045
        PP_CHARSET_SWEDISH_AUTO = 29
        PP_CHARSET_SWEDISH_SWEDEN = 1053
        PP_CHARSET_DANISH_AUTO = 6
        PP_CHARSET_DANISH_DENMARK = 1030
        PP_CHARSET_FINNISH_AUTO = 11
        PP_CHARSET_FINNISH_FINLAND = 1035
        PP_CHARSET_DUTCH_AUTO = 19
        PP_CHARSET_DUTCH_NETHERLAND = 1043
        PP_CHARSET_TURKISH_AUTO = 31
        PP_CHARSET_TURKISH = 1055
        PP_CHARSET_PORTUGUESE_AUTO = 22
        PP_CHARSET_PORTUGUESE_BRAZIL = 1046
        PP_CHARSET_PORTUGUESE_PORTUGAL = 2070
        PP_CHARSET_EASTEUROPE_AUTO = 128
        PP_CHARSET_WESTEUROPE_AUTO = 129
        PP_CHARSET_RUSSIAN = 1049
        PP_CHARSET_GREEK = 1032
        PP_CHARSET_CZECH = 1029
        PP_CHARSET_SLOVAK = 1051
        PP_CHARSET_ARABIC = 1025
        PP_CHARSET_THAILAND = 4180
    End Enum

    ''' <summary>
    ''' Shared SDK object: it is created on first use by the start or register handlers and set back
    ''' to Nothing by BtnEnd_Click or Window_Closed, so a later start creates it again.
    ''' </summary>
    Private m_App As WCSDK2.IIApplication
    ''' <summary>
    ''' Stays zero until Window_Loaded runs SetHWND.
    ''' </summary>
    Private m_hWnd As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' Probes 1.jpg, 2.jpg and so on until a name is free. For example, with 1.jpg and 2.jpg on the
    ''' desktop, tbFile gets Desktop\3.jpg, and iFileNum = 0 then ends the loop.
    ''' </summary>
    Private Sub SetScanFileName()
        Dim strDesktop = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Dim iFileNum As Integer = 1
        While (Not iFileNum = 0)
            Dim strFileName As String = strDesktop + "\" + iFileNum.ToString() + ".jpg"

            If File.Exists(strFileName) Then
                iFileNum = iFileNum + 1
            Else
                Me.tbFile.Text = strFileName
                iFileNum = 0
            End If
        End While
    End Sub
    'Set the hwnd for UI show.
    Private Sub SetHWND()
        m_hWnd = New WindowInteropHelper(Me.MainDlg).Handle
    End Sub
    ''' <summary>
    ''' Callers pass the SDK's Integer result, which is converted to the enum implicitly, so 0 shows
    ''' "Return Msg: WCSDK_RTN_SUCESS".
    ''' </summary>
    Private Sub SetErrorMsg(ByVal rtn As WCS_RTN)
        SetMessage(rtn.ToString)
    End Sub
    Private Sub SetMessage(ByVal strMsg As String)
        tbMsg.Content = "Return Msg: " + strMsg
    End Sub
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        'Must call this function
        SetHWND()
        SetScanFileName()
    End Sub
    Private Sub Window_Unloaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub
    Private Sub Window_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Need to release ComObject ,or the scanner light will still on for some senario until the API call "ReleaseComObject" to return 0
        If Not m_App Is Nothing Then
            ' The SDK is uninitialised before the references are dropped; each ReleaseComObject
            ' call returns the remaining count, and the loop stops at 0.
            m_App.UnInitSDK()
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(m_App) > 0)

            End While
            m_App = Nothing
        End If
    End Sub

    Private Sub BtnStart_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SetMessage("")
        If (m_App Is Nothing) Then
            Try
                ' If creation throws, the handler returns and m_App stays Nothing, so the later
                ' buttons stay inert.
                m_App = New WCSDK2.IApplication()
            Catch eE As Exception
                MessageBox.Show("WCSDK2W8_CUSTOM.IApplication NOT FOUND, May be Worldcard no install")
                Return
            End Try
        End If

        ' A code shorter than 30 characters gets the warning and InitSDK is not called; the object
        ' created above is kept either way.
        If String.IsNullOrEmpty(serailBox.Text) Or serailBox.Text.Length < 30 Then
            MessageBox.Show("Please input correct serial code.", "Sollano", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        Else

            Dim codeString As String = serailBox.Text
            ' The window handle from Window_Loaded is passed along, and the returned code is shown
            ' by name.
            Dim iRes As Integer = m_App.InitSDK(codeString, "OEM_SCANX", "Your Product Name", m_hWnd)
            SetErrorMsg(iRes)
        End If
    End Sub
    Private Sub BtnStartKeyPro_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SetMessage("")
        If (m_App Is Nothing) Then
            Try
                m_App = New WCSDK2.IApplication()
            Catch eE As Exception
                MessageBox.Show("WCSDK2W8_CUSTOM.IApplication NOT FOUND, May be Worldcard no install")
                Return
            End Try
        End If
        ' Starts the SDK without a typed serial code, using the same product strings as
        ' BtnStart_Click.
        Dim iRes As Integer = m_App.InitSDKByKeyPro("OEM_SCANX", "Your Product Name", m_hWnd)
        SetErrorMsg(iRes)
    End Sub
    Private Sub BtnScan_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SetMessage("")
        If (Not m_App Is Nothing) Then
            ' Writes the scan to the name in tbFile. The name is then recomputed, so it advances
            ' only if the scan created that file; after a failed scan the same name is offered
            ' again.
            Dim iRes As Integer = m_App.ScanCardtoMemory(1, Me.tbFile.Text)
            SetErrorMsg(iRes)
            SetScanFileName()

        End If
    End Sub
    Private Sub BtnScanOnWnd_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SetMessage("")
        If (Not m_App Is Nothing) Then
            Dim Left As Double = Canvas.GetLeft(Me.rcPic)
            Dim Top As Double = Canvas.GetTop(Me.rcPic)
            ' The rectangle's canvas position and size become its corner coordinates. For example,
            ' left 10, top 20, width 200 and height 120 give (10, 20, 210, 140).
            Dim iRes As Integer = m_App.ScanCardtoMemoryOnWnd(1, Me.tbFile.Text, m_hWnd, CInt(Left), CInt(Top), CInt(Left + Me.rcPic.ActualWidth), CInt(Top + Me.rcPic.ActualHeight))
            SetErrorMsg(iRes)
            SetScanFileName()
        End If
    End Sub
    Private Sub BtnCalibrate_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If (Not m_App Is Nothing) Then
            ' The result is shown, but the earlier message is not cleared first, unlike the other
            ' handlers.
            Dim iRes As Integer = m_App.CalibrateScanner()
            SetErrorMsg(iRes)
        End If
    End Sub
    Private Sub BtnEnd_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SetMessage("")
        If (Not m_App Is Nothing) Then
            Try
                ' If UnInitSDK or a release throws, the jump to the Catch skips the reset of
                ' m_App, so the object stays set and "Fail" is shown.
                m_App.UnInitSDK()
                ' Releases the COM object as Window_Closed does, so the scanner is not held.
                While (System.Runtime.InteropServices.Marshal.ReleaseComObject(m_App) > 0)

                End While
                m_App = Nothing
                SetMessage("Success End")
            Catch eE As Exception
                SetMessage("Fail")
            End Try
        End If
    End Sub
    'Do not suggest to use this function, 
    'because the total charset count is 38, and the UI need list all language or user may be confuse.
    Private Sub BtnGetLang_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If (Not m_App Is Nothing) Then
            ' Indices run from 0 to CharSetCount - 1, and each one is asked for its charset code.
            Dim iCharSetCount As Integer = m_App.CharSetCount
            Dim iSeq As UInteger = 0
            While (iSeq < iCharSetCount)
                Dim lang As UShort = m_App.CharSetInSeq(iSeq)
                Dim charset As RecogCharset = lang
                ' This is true only when the SDK returns code 0; a nonzero code the enum lacks
                ' still goes to ToString below, which then gives its digits.
                If (charset = 0) Then
                    cbLang.Items.Add(lang.ToString())
                Else
                    cbLang.Items.Add(charset.ToString())
                End If

                iSeq = iSeq + 1
            End While
            If (cbLang.Items.Count > 0) Then
                ' Selecting the first entry gives BtnRecog_Click a SelectedItem to work with.
                cbLang.SelectedIndex = 0
            End If
        End If
    End Sub
    Private Sub BtnRecog_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SetMessage("")
        If (Not m_App Is Nothing) And (Not cbLang.SelectedItem Is Nothing) Then
            ' The list holds charset names, or digits for a code the enum lacks; Parse takes both.
            Dim lang As RecogCharset = [Enum].Parse(GetType(RecogCharset), cbLang.SelectedItem)
            Dim strResult As String = ""
            ' Recognises the card the last scan left in the SDK's memory.
            Dim iRes As Integer = m_App.RecogCardInMemory(lang, strResult)
            ' The text is shown whatever code comes back, so after a failure it may be empty.
            tbResult.Text = strResult
            SetErrorMsg(iRes)
        End If
    End Sub
    Private Sub serailBox_PreviewGotKeyboardFocus(sender As Object, e As System.Windows.Input.KeyboardFocusChangedEventArgs)
        ' This runs on every focus entry, so returning to the box wipes any code already typed
        ' there.
        serailBox.Text = ""
        serailBox.Foreground = System.Windows.Media.Brushes.Black
    End Sub

    Private Sub CheckRegister_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        ' The same lazy creation as in BtnStart_Click, so the register check can run before any
        ' start.
        If (m_App Is Nothing) Then
            Try
                m_App = New WCSDK2.IApplication()
            Catch eE As Exception
                MessageBox.Show("WCSDK2W8_CUSTOM.IApplication NOT FOUND, May be Worldcard no install")
                Return
            End Try
        End If
        ' Used as the folder name in the registration-file path below.
        Dim strFile As String = "WCSDK"
        ' VB does not escape "\\", so the path has doubled separators, for example
        ' C:\ProgramData\\Sollano\\WCSDK\\WorldCardSync.wreg.
        Dim iRes As Integer = m_App.DoCheckLocalRegisterFileOK("OEM_SCANX", "Your Product Name", m_hWnd, (Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Sollano\\" + strFile + "\\WorldCardSync.wreg"))
        SetErrorMsg(iRes)

    End Sub

End Class
