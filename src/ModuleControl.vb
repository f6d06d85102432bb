' Keeps program-wide state as Shared members of CommonInfo, reached through the type name, plus a
' helper that gives 0-based TextBox line numbers on either runtime. Form2's worker and UI thread
' exchange line text and offsets through Temp, LineStart, LineLength and TextLineEnd, and they
' check input with regM, regN and regH.
Option Explicit On
Imports System.Text.RegularExpressions

Module ModuleControl
    Structure CommonInfo
        ''' <summary>
        ''' These are Windows clipboard-viewer chain messages.
        ''' </summary>
        Public Const WM_DRAWCLIPBOARD As Integer = &H308
        Public Const WM_CHANGECBCHAIN As Integer = &H30D
        Public Const TorrentExtension = ".torrent"
        ''' <summary>
        ''' The mirrors setting is split on single spaces, and ConvertHash indexes entries 0 to 2.
        ''' </summary>
        Public Shared Url() As String = My.Settings.Mirrors.Split(" "c)
        Public Shared TextLineEnd, i, m, LineStart, LineLength As Integer
        Public Shared mNextClipBoardViewerHWnd As IntPtr
        Public Shared CaretLine, OtherLine, Temp, CBText As String
        Public Shared CBTemp As Match
        Public Shared CBCTemp As MatchCollection
        Public Shared isView As Boolean = False
        Public Shared isWndShows As Boolean = False
        ''' <summary>
        ''' IgnoreCase accepts lower-case input, though Form2 uppercases first; the 40-character
        ''' class takes any letter or digit, not only hex.
        ''' </summary>
        Public Shared regM As New Regex("MAGNET:\?XT=URN:BTIH:[A-Z\d]{40}&?|[A-Z\d]{40}", RegexOptions.IgnoreCase)
        Public Shared regN As New Regex("name\d+:", RegexOptions.IgnoreCase)
        Public Shared regH As New Regex("d8:announce\d+:", RegexOptions.IgnoreCase)
    End Structure

    ''' <summary>
    ''' The line number Mono's TextBox gives the first line; .NET Framework's gives 0.
    ''' </summary>
    Private ReadOnly FirstLineNumber As Integer = If(Type.GetType("Mono.Runtime") Is Nothing, 0, 1)

    ''' <summary>
    ''' 0-based line of the character at index, as on .NET Framework.
    ''' </summary>
    Function LineFromCharIndex(box As TextBox, index As Integer) As Integer
        ' Example: a character on the first line gives 1 on Mono and 0 on .NET Framework, and both
        ' cases return 0.
        Return box.GetLineFromCharIndex(index) - FirstLineNumber
    End Function
End Module
