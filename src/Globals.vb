Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap
Imports Microsoft.VisualBasic.Logging

Module Globals
#Region "ListView Backcolor"
    ' Custom Draw constants
    Public Const ICC_LISTVIEW_CLASSES As Integer = &H1
    ''' <summary>
    ''' Passed as a color value, -1 means "no color". SetListViewBackgroundImage sends it as the
    ''' text background so item text does not paint over the background image.
    ''' </summary>
    Public Const CLR_NONE As Integer = -1

    ' ListView-related constants.
    Public Const LVM_FIRST As Integer = &H1000
    ''' <summary>
    ''' The LVBKIF flags are OR'd into LVBKIMAGE.ulFlags. The image source occupies the bits covered
    ''' by LVBKIF_SOURCE_MASK (&amp;H3), and the tiling style is the separate &amp;H10 bit.
    ''' </summary>
    Public Const LVBKIF_SOURCE_NONE As Integer = &H0
    Public Const LVBKIF_SOURCE_HBITMAP As Integer = &H1
    Public Const LVBKIF_SOURCE_URL As Integer = &H2
    Public Const LVBKIF_SOURCE_MASK As Integer = &H3
    Public Const LVBKIF_STYLE_NORMAL As Integer = &H0
    Public Const LVBKIF_STYLE_TILE As Integer = &H10
    Public Const LVBKIF_STYLE_MASK As Integer = &H10
    ''' <summary>
    ''' Each background-image message comes in an ANSI form and a wide-character form, at different
    ''' offsets from LVM_FIRST.
    ''' </summary>
    Public Const LVM_SETBKIMAGEA As Integer = (LVM_FIRST + 68)
    Public Const LVM_SETBKIMAGEW As Integer = (LVM_FIRST + 138)
    Public Const LVM_GETBKIMAGEA As Integer = (LVM_FIRST + 69)
    Public Const LVM_GETBKIMAGEW As Integer = (LVM_FIRST + 139)

#If UNICODE Then
    ''' <summary>
    ''' The UNICODE compile constant picks which form LVM_SETBKIMAGE and LVM_GETBKIMAGE refer to.
    ''' The chosen form must agree with how the pszImage string is marshalled.
    ''' </summary>
    Public Const LVM_SETBKIMAGE As Integer = LVM_SETBKIMAGEW
    Public Const LVM_GETBKIMAGE As Integer = LVM_GETBKIMAGEW
#Else
    Public Const LVM_SETBKIMAGE As Integer = LVM_SETBKIMAGEA
    Public Const LVM_GETBKIMAGE As Integer = LVM_GETBKIMAGEA
#End If
    Public Const LVM_SETTEXTBKCOLOR = (LVM_FIRST + 38)
    Public Const LVM_SETITEMSTATE = LVM_FIRST + 43
    Public Const LVM_GETITEMSTATE = LVM_FIRST + 44
    Public Const LVM_GETITEMTEXT = LVM_FIRST + 45
    ' ListView extended styles
    Public Const LVM_SETEXTENDEDLISTVIEWSTYLE = LVM_FIRST + 54
    Public Const LVM_GETEXTENDEDLISTVIEWSTYLE = LVM_FIRST + 55
    ''' <summary>
    ''' These extended-style bits are combined with Or and sent through
    ''' LVM_SETEXTENDEDLISTVIEWSTYLE.
    ''' </summary>
    Public Const LVS_EX_GRIDLINES = &H1
    Public Const LVS_EX_CHECKBOXES = &H4
    Public Const LVS_EX_FULLROWSELECT = &H20
    Public Const LVIF_STATE As Long = &H8
    Public Const LVIS_STATEIMAGEMASK As Long = &HF000


    ' ShellExecute/ShowWindow
    Public Const SW_NORMAL As Long = &H1
    Public Const SW_SHOWMAXIMIZED As Long = &H3
    Public Const SW_SHOWDEFAULT As Long = 10
    Public Const SW_SHOWNOACTIVATE As Long = 4
    Public Const SW_SHOWNORMAL As Long = 1

    ' ListView: SendMesssage: .lParam
    Public Const SHGFI_TYPENAME As Long = &H400
    Public Const MAX_PATH As Long = 260


    Private Structure LVCOLUMN
        Dim mask As Long
        Dim fmt As Long
        Dim cx As Long
        Dim pszText As String
        Dim cchTextMax As Long
        Dim iSubItem As Long
        Dim iImage As Long
        Dim iOrder As Long
    End Structure

    Public Structure LV_ITEM
        Dim mask As Long
        Dim iItem As Long
        Dim iSubItem As Long
        Dim state As Long
        Dim stateMask As Long
        Dim pszText As String
        Dim cchTextMax As Long
        Dim iImage As Long
        Dim lParam As Long
        Dim iIndent As Long
    End Structure

    Public Structure tagINITCOMMONCONTROLSEX
        Dim dwSize As Long                   ' size of this structure
        Dim dwICC As Long                    ' flags indicating which classes to be initialized
    End Structure

    ''' <summary>
    ''' This structure is passed by reference to the private SendMessage overload.
    ''' SetListViewBackgroundImage fills only ulFlags, pszImage and cchImageMax, so hbm and the
    ''' offsets keep their default zero values.
    ''' </summary>
    Private Structure LVBKIMAGE
        Dim ulFlags As Integer
        Dim hbm As IntPtr
        Dim pszImage As String
        Dim cchImageMax As Integer
        Dim xOffsetPercent As Integer
        Dim yOffsetPercent As Integer
    End Structure

    ''' <summary>
    ''' Passing a window handle suspends drawing of that window, and passing IntPtr.Zero releases
    ''' the lock. Callers can use this to batch list updates without flicker.
    ''' </summary>
    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hWndLock As IntPtr) As Boolean
#End Region

#Region "Dataset"
    ''' <summary>
    ''' These module-level DataSets are shared by every form that reads or fills log and playback
    ''' data.
    ''' </summary>
    Public dsLogData As DataSet         ' Stores Logged Data Records
    Public dsPlayback As DataSet        ' Stores Data Parsed for Playback
#End Region

#Region "Settings"
    ' Config file object to work with xml settings file
    Public xSettings As New XMLSettings("")

    ' Function used to join two byte arrays
    Public Function ConcatBytes(ByVal a As Byte(), ByVal b As Byte()) As Byte()
        ' If either array is Nothing, the other array itself is returned rather than a copy, so
        ' later writes to the result change the caller's array. When both are Nothing, the result
        ' is Nothing.
        If a Is Nothing Then
            Return b
        ElseIf b Is Nothing Then
            Return a
        End If

        ' The result is sized to hold both inputs. For example, with a of length 3 and b of length
        ' 2, the upper bound is 4 (five bytes), and b is copied in starting at index 3, straight
        ' after the last byte of a.
        Dim c(a.Length + b.Length - 1) As Byte
        Call Array.Copy(a, c, a.Length)
        Call Array.Copy(b, 0, c, a.Length, b.Length)

        Return c
    End Function

    ''' <summary>
    ''' These untyped lists are shared program-wide, so any item type can be added. Readers must
    ''' cast each element.
    ''' </summary>
    Public lstGauges As New ArrayList
    Public lstGraphs As New ArrayList
    Public lstCharts As New ArrayList
    Public lstAlerts As New ArrayList

    ''' <summary>
    ''' There are two SendMessage overloads. This one passes LVBKIMAGE by reference so the control
    ''' can read the structure. The next one sends plain integers for messages such as
    ''' LVM_SETTEXTBKCOLOR.
    ''' </summary>
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As LVBKIMAGE) As Boolean
    Public Declare Auto Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Long
    ''' <summary>
    ''' The image is set in two messages, in order. First the item text background is made
    ''' transparent, then the control is told to load the image from the given file path. The
    ''' Boolean returned is the control's answer to the second message only.
    ''' </summary>
    Function SetListViewBackgroundImage(ByVal ListView As ListView _
, ByVal BackgroundImageFileName As String) As Boolean
        ' Routine for ListView control to Display Background Image.
        ' ListView: ListView to receive BackgroundImage
        ' BackgroundImageFileName: Full path and name of Image file to be used

        Dim bkImage As LVBKIMAGE
        Dim lResult As Boolean

        bkImage.pszImage = BackgroundImageFileName
        bkImage.cchImageMax = Len(bkImage.pszImage)
        ' With a URL source, the control loads the image itself from pszImage, so no bitmap handle
        ' is needed and hbm stays zero.
        bkImage.ulFlags = LVBKIF_SOURCE_URL
        ' Without this step, each item's text would be drawn on an opaque background that hides
        ' the image behind it.
        SendMessage(ListView.Handle, LVM_SETTEXTBKCOLOR, 0, CLR_NONE)
        lResult = SendMessage(ListView.Handle, _
   LVM_SETBKIMAGE, _
   0, _
   bkImage)
        SetListViewBackgroundImage = lResult
    End Function

    ' Reads the whole stream as UTF-8 text
    Public Function StreamToString(ByVal st As System.IO.Stream) As String
        ' The stream is rewound before reading so the whole content is returned wherever the
        ' caller left the position. It is rewound again afterwards so the same stream can be read
        ' once more.
        st.Position = 0
        Dim sResult As String
        If st.CanRead And st.CanSeek Then
            ' The buffer is sized from the stream length. For example, a 10-byte stream gives an
            ' upper bound of 9, which is ten bytes. The bytes are taken in a single Read call.
            Dim bytes(CInt(st.Length - 1)) As Byte
            st.Read(bytes, 0, bytes.Length)
            st.Position = 0
            sResult = Encoding.UTF8.GetString(bytes)
        End If
        Return sResult
    End Function

    ' Writes the text as UTF-8 into a new stream
    Public Function StringToStream(ByVal s As String) As System.IO.Stream
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(s)
        ' The character count is only an initial capacity. The MemoryStream grows when the UTF-8
        ' bytes outnumber the characters, as happens with non-ASCII text.
        Dim st As System.IO.Stream = New System.IO.MemoryStream(s.Length)
        st.Write(bytes, 0, bytes.Length)
        ' The stream is rewound so a reader such as XmlToObj starts from the first byte.
        st.Position = 0
        Return st
    End Function

    ' Serializes an object to SOAP xml
    Public Function ObjToXml(ByVal obj As Object) As String
        ' SoapFormatter writes the object graph into a memory stream, and StreamToString then
        ' decodes it as UTF-8. The object, and everything it references, must be marked
        ' Serializable.
        Dim formatter As IFormatter
        Dim sXml As String
        Dim st As System.IO.Stream = New System.IO.MemoryStream()
        formatter = New SoapFormatter()
        formatter.Serialize(st, obj)
        sXml = StreamToString(st)
        st.Close()
        st = Nothing
        ObjToXml = sXml
    End Function

    ' Deserializes an object from SOAP xml
    Public Function XmlToObj(ByVal Xml As String) As Object
        ' This reverses ObjToXml. The text is re-encoded as UTF-8 into a stream and handed to
        ' SoapFormatter. The result is returned as Object, so callers must cast it to the expected
        ' type.
        Dim formatter As IFormatter = New SoapFormatter()
        Dim st As System.IO.Stream = StringToStream(Xml)
        XmlToObj = formatter.Deserialize(st)
        st.Close()
        st = Nothing
    End Function
#End Region

#Region "Guages"
    ''' <summary>
    ''' The enum is marked Serializable so that GaugeDataItem values containing it can pass through
    ''' ObjToXml and XmlToObj.
    ''' </summary>
    <Serializable()> _
    Public Enum gType
        CircularGauge
        LinearGauge
        StateIndicator
        NumericIndicator
    End Enum

    ''' <summary>
    ''' The Serializable attribute lets SoapFormatter handle this structure. Min and Max carry the
    ''' numeric range stored alongside the gauge's names and data keys.
    ''' </summary>
    <Serializable()> _
    Public Structure GaugeDataItem
        Dim GaugeType As gType
        Dim TemplateName As String
        Dim GaugeName As String
        Dim GaugePointerName As String
        Dim DataItem As String
        Dim DataKey As String
        Dim Min As Double
        Dim Max As Double
    End Structure

#End Region

#Region "Charts"

    <Serializable()> _
    Public Structure ChartDataItem
        Dim ChartType As String
        Dim SeriesName As String
        Dim DataItem As String
        Dim DataKey As String
        Dim Min As Double
        Dim Max As Double
    End Structure
#End Region

#Region "General"
    'Boolean flag used to indicate if errors should be written
    Public bIsErrorLog As Boolean = False

    ''' <summary>
    ''' Each call sets bIsErrorLog and appends one CSV line to a file beside the executable. The
    ''' date in the file name gives one file per day. StreamWriter in append mode creates that day's
    ''' file on first use.
    ''' </summary>
    Public Function WriteErrorLog(ByVal FunctionLocation As String, ByVal ErrorMessage As String, Optional ByVal MsgBoxText As String = "", Optional ByVal MsgBoxCaption As String = "")
        bIsErrorLog = True

        Dim FilePath As String = Application.StartupPath & "\EvteToErrorLog_" & Format(Now, "yyyy.MM.dd") & ".csv"
        Dim objFile As Object = New System.IO.StreamWriter(FilePath, True)
        ' The columns are, in order: date, time with fractional seconds, location, message,
        ' message box text and caption. Values are joined with commas and no quoting.
        objFile.WriteLine(Format(Now, "yyyy-MM-dd") & "," & Format(Now, "HH:mm:ss.fffff") & "," & FunctionLocation & "," & ErrorMessage & "," & MsgBoxText & "," & MsgBoxCaption)
        objFile.Close()

        ' A message box appears only when text is supplied. An empty caption falls back to
        ' "EvteTo".
        If MsgBoxText <> "" Then
            If MsgBoxCaption = "" Then MsgBoxCaption = "EvteTo"
            MessageBox.Show(MsgBoxText, MsgBoxCaption)
        End If
    End Function

#End Region ' Misc functions
End Module

    ''' <summary>
    ''' This ListView lets a background image show through. It makes the back color transparent,
    ''' adjusts paint styles while the background is erased, and clears the text background color
    ''' during custom draw.
    ''' </summary>
    Public Class ListViewWithBackground : Inherits System.Windows.Forms.ListView
        Private Const WM_ERASEBKGND As Integer = &H14
        Private Const WM_NOTIFY As Integer = &H4E
        ''' <summary>
        ''' WinForms sends child notifications back to the control under WM_NOTIFY plus &amp;H2000,
        ''' so WM_NOTIFY's custom-draw messages arrive here under this code.
        ''' </summary>
        Private Const WM_REFLECTNOTIFY As Integer = &H2000 + WM_NOTIFY
        Private Const NM_CUSTOMDRAW As Integer = -12
        Private Const CDDS_PREPAINT As Integer = &H1
        Private Const CDDS_ITEM As Integer = &H10000
        ''' <summary>
        ''' Item pre-paint is the item flag combined with the pre-paint flag, so one Case can match
        ''' both stages.
        ''' </summary>
        Private Const CDDS_ITEMPREPAINT As Integer = (CDDS_ITEM Or CDDS_PREPAINT)
        '==================================================================
        ' UNMANAGED Structures
        '==================================================================
        Private Structure NMHDR
            Dim hwndFrom As IntPtr
            Dim idFrom As Integer
            Dim code As Integer
        End Structure

        Private Structure RECT
            Dim left As Integer
            Dim top As Integer
            Dim right As Integer
            Dim bottom As Integer

            Public Sub New(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
                Me.left = left
                Me.top = top
                Me.right = right
                Me.bottom = bottom
            End Sub

            Shared Function FromXYWH(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As RECT
                Return New RECT(x, y, x + width, y + height)
            End Function
        End Structure

        ''' <summary>
        ''' The field order and types must match the native layout, because these structures are
        ''' read from and written to the notification memory with Marshal.
        ''' </summary>
        Private Structure NMCUSTOMDRAW
            Dim nmcd As NMHDR
            Dim dwDrawStage As Integer
            Dim hdc As IntPtr
            Dim rc As RECT
            Dim dwItemSpec As Integer
            Dim uItemState As Integer
            Dim lItemlParam As IntPtr
        End Structure

        Private Structure NMLVCUSTOMDRAW
            Dim nmcd As NMCUSTOMDRAW
            Dim clrText As Integer
            Dim clrTextBk As Integer
            Dim iSubItem As Integer
        End Structure

        '==================================================================
        Const CLR_NONE As Integer = &HFFFFFFFF

        Sub New()
            ' Allow the listview to use a transparent back color.
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        ''' <summary>
        ''' Erase messages run with temporarily changed paint styles. Reflected custom-draw
        ''' notifications are processed by the base class first and then rewritten in place. All
        ''' other messages go straight to the base class.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            Dim hadAllPaintingInWmPaint As Boolean, hadUserPaint As Boolean
            Dim hdr As New NMHDR
            Dim nmlvcd As NMLVCUSTOMDRAW
            Select Case m.Msg
                Case WM_ERASEBKGND
                    ' This is a special case. The ListView control sends the WM_ERASEBKGND message to itself when it
                    ' detects the transparent back color. Adjust the paint styles while the background is erased.
                    hadUserPaint = MyBase.GetStyle(ControlStyles.UserPaint)
                    hadAllPaintingInWmPaint = MyBase.GetStyle(ControlStyles.AllPaintingInWmPaint)
                    ' During the erase, UserPaint is switched on and AllPaintingInWmPaint is
                    ' switched off. The saved values are restored afterwards so the control's
                    ' normal painting behavior is unaffected.
                    MyBase.SetStyle(ControlStyles.UserPaint, True)
                    MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, False)
                    MyBase.WndProc(m)
                    MyBase.SetStyle(ControlStyles.UserPaint, hadUserPaint)
                    MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, hadAllPaintingInWmPaint)

                Case WM_REFLECTNOTIFY
                    ' Chaining to let the original control paint. If we didn't do this the control wouldn't
                    ' paint the text nor the grid lines.
                    MyBase.WndProc(m)

                    ' Reflect all NM_CUSTOMDRAW notifications back to the control.
                    hdr = CType(Marshal.PtrToStructure(m.LParam, hdr.GetType), NMHDR)
                    ' Only custom-draw notifications are rewritten. Any other reflected
                    ' notification has already been handled by the base call above.
                    If hdr.code = NM_CUSTOMDRAW Then
                        ' Check if the control sends custom draw messages to itself.
                        nmlvcd = CType(Marshal.PtrToStructure(m.LParam, nmlvcd.GetType), NMLVCUSTOMDRAW)
                        ' The text background is cleared for the whole-control pre-paint stage and
                        ' for each item's pre-paint stage. Other stages pass through unchanged.
                        Select Case nmlvcd.nmcd.dwDrawStage
                            Case CDDS_PREPAINT, CDDS_ITEMPREPAINT
                                ' Set the background color to an invalid color to make the background transparent,
                                ' this prevents the column values from being double painted.
                                nmlvcd.clrTextBk = CLR_NONE
                        End Select
                        ' The modified structure is copied back over the original notification
                        ' memory, so the native side sees the new clrTextBk value.
                        Marshal.StructureToPtr(nmlvcd, m.LParam, True)
                    End If
                ' All other messages get the standard ListView handling.
                Case Else
                    MyBase.WndProc(m)
            End Select
        End Sub
        ''' <summary>
        ''' This applies the same stage test and text-background change as the inline code in
        ''' WndProc. It writes to the structure passed by reference, so the caller must still copy
        ''' that structure back into the message memory.
        ''' </summary>
        Private Sub HandleCustomDraw(ByRef nmlvcd As NMLVCUSTOMDRAW, ByVal m As System.Windows.Forms.Message)
            Select Case nmlvcd.nmcd.dwDrawStage
                Case CDDS_PREPAINT, CDDS_ITEMPREPAINT
                    ' Set the background color to an invalid color to make the background transparent,
                    ' this prevents the column values from being double painted.
                    nmlvcd.clrTextBk = CLR_NONE
            End Select
        End Sub

    End Class
