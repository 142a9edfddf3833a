' Keeps program-wide state in public module fields and wraps native Windows CE calls: it plays a
' WAV file, shows or hides the soft input panel, launches a program and finds the assembly's
' folder. showinp and hideinp act on inpobject and do nothing while dopid is 0, so both must be
' set before they take effect. The remaining functions are small helpers for number display,
' registration checks and file names.
Option Strict On

Imports Microsoft.Win32
Imports Microsoft.WindowsCE
Imports Microsoft.WindowsCE.Forms


Module Module1

    Public BImagedata, FoodPicsData, FoodPicsSMData As ImageList
    Public inpobject As InputPanel
    Public ModNames(8) As String
    Public MasterHelpIcon As PictureBox
    Public CatNames() As String
    Public CatIDs() As Integer
    Public CatIcons() As Integer
    Public ModIndex, LastMod, swaped, EXPLevel, RegFlg As Integer
    Public dopid As Integer
    ''' <summary>
    ''' Field order matches the native PROCESS_INFORMATION layout that CreateProcess fills, with the
    ''' two handles first and then the two IDs; runie and runprog read the handles back to close
    ''' them.
    ''' </summary>
    Public Class ProcessInfo
        Public Process As Integer
        Public Thread As Integer
        Public ProcessID As Integer
        Public ThreadID As Integer
    End Class
    Public Class Sound
        ' Declaration of the Win32 API.  
        Private Declare Function PlaySoundW Lib "coredll.dll" Alias "PlaySoundW" ( _
              ByVal lpszName As String, _
              ByVal hModule As Int32, _
              ByVal dwFlags As Int32) As Int32
        'Plays a selected WAV file  
        Public Shared Sub Play(ByVal FileName As String)
            ' With flags 0 the call plays synchronously, so Play returns only after the sound
            ' ends.
            Dim retval As Int32
            retval = PlaySoundW(FileName, 0, 0)
        End Sub
        'No need for a constructor, it is just a library of   
        'shared functions.  
    End Class
    Public Class Sip

        ' Platform Invoke of the SipShowIM function  
        <System.Runtime.InteropServices.DllImport("coredll.dll")> _
        Private Shared Function SipShowIM(ByVal i As SIPStatus) As Int32
        End Function

        Private Enum SIPStatus As Int32
            SIPF_OFF = 0
            SIPF_ON = 1
        End Enum

        ' Show the SIP in Shared methods  
        Public Shared Sub Show()
            SipShowIM(SIPStatus.SIPF_ON)
        End Sub

        ' Hide the SIP in Shared methods  
        Public Shared Sub Hide()
            SipShowIM(SIPStatus.SIPF_OFF)
        End Sub

    End Class

    Public Sub showinp()
        If dopid = 0 Then Exit Sub
        ' Any exception, such as inpobject still being Nothing, is swallowed, so callers never see
        ' a failure; hideinp behaves the same way.
        Try
            If inpobject.Enabled = False Then inpobject.Enabled = True
        Catch ex As Exception
        End Try
    End Sub
    Public Sub hideinp()
        If dopid = 0 Then Exit Sub
        Try
            If inpobject.Enabled = True Then inpobject.Enabled = False
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Picks a precision by size. Below 0.001, including negatives, gives "0". Below 1 keeps up to
    ''' two decimals with no leading zero, so 0.456 gives ".46". Below 10 keeps one decimal, so 3.27
    ''' gives "3.3". Larger values round to whole units, so 12.6 gives "13".
    ''' </summary>
    Public Function cvtdisplay(ByVal tval As Single) As String
        If tval < 0.001 Then
            Return "0"
        ElseIf tval < 1 Then
            Return Format(tval, ".##")
        ElseIf tval < 10 Then
            Return Format(tval, "0.#")
        Else : Return Format(tval, "0.")

        End If
    End Function
    Public Sub runie(ByVal tpath As String)
        Dim procInfo As New ProcessInfo
        ' Both handles are closed at once; the started program keeps running, but no handle
        ' remains to wait on it or stop it.
        CreateProcess("iexplore.exe", tpath, IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, New Byte(128) {}, procInfo)
        CloseHandle(procInfo.Thread)
        CloseHandle(procInfo.Process)

    End Sub
    Public Sub runprog(ByVal tfile As String, ByVal targ As String)
        Dim procInfo As New ProcessInfo


        CreateProcess(tfile, targ, IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, New Byte(128) {}, procInfo)
        CloseHandle(procInfo.Thread)
        CloseHandle(procInfo.Process)

    End Sub
    Private Declare Function CreateProcess Lib "coredll.Dll" (ByVal strImageName As String, ByVal strCmdLine As String, ByVal pProcessAttributes As IntPtr, ByVal pThreadAttributes As IntPtr, ByVal bInheritsHandle As Integer, ByVal dwCreationFlags As Integer, ByVal pEnvironment As IntPtr, ByVal pCurrentDir As IntPtr, ByVal bArray() As Byte, ByVal oProc As ProcessInfo) As Integer
    Private Declare Function CloseHandle Lib "coredll.Dll" (ByVal hObject As Integer) As Integer

    Public Function apppath() As String

        ' CodeBase is a URI string, so it is parsed with Uri, and LocalPath turns it into a file
        ' path before GetDirectoryName strips the file name.
        Dim tapppath As String

        ' Get the path to the assembly  
        Dim thisPath As String = _
           System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase

        ' Return the directory name from the path  
        tapppath = System.IO.Path.GetDirectoryName(New Uri(thisPath).LocalPath)
        Return tapppath


    End Function
    Public Function CheckReg(ByVal key As String) As Boolean

        'Registration data format
        Dim License(55) As Byte
        ' Placeholder: the 56-byte registration key data is filled in here
        Try
            ' Any exception from the check counts as not registered, so the function returns False
            ' instead of throwing.
            Return (InTheHand.Registration.Check(License, key))
        Catch
            Return False
        End Try




    End Function
    Public Function GetFile(ByVal Filename As String) As String
        'Returns file name from path
        Dim PathBroke() As String

        ' An empty name returns "" and a name with no backslash comes back unchanged. Otherwise
        ' the last backslash-separated piece is returned, so "\Windows\a.wav" gives "a.wav" and a
        ' path ending in a backslash gives "".
        If Filename.Length = 0 Then
            Return ""
        End If
        If InStr(Filename, "\") = 0 Then
            Return Filename
        End If

        PathBroke = Filename.Split(New Char() {"\"c})

        Return PathBroke(PathBroke.GetUpperBound(0))
    End Function
End Module
