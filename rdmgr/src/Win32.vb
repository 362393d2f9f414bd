' Wraps user32 SendMessageW so a ListView's column header can be read and changed.
' ListView_GetHeader sends LVM_GETHEADER to the ListView to get the header control's handle.
' Header_GetItem and Header_SetItem then send HDM_GETITEMW and HDM_SETITEMW with an HDITEM to that
' header handle, not to the ListView. HDI_FORMAT is a value for the HDITEM mask, and HDF_SORTUP
' and HDF_SORTDOWN are flags for its fmt field.
Imports System.Runtime.InteropServices
Public Class Win32
    'Win32 APIのラップ

    'ヘッダーコントロールのサイズ情報取得/設定用構造体
    Public Const HDI_FORMAT As Integer = &H4&
    'ヘッダーコントロール表示フォーマット
    Public Const HDF_SORTUP As Integer = &H400&
    'コントロールの昇順アイコン挿入フラグ
    Public Const HDF_SORTDOWN As Integer = &H200&
    'コントロールの降順アイコン挿入フラグ

    'Win32 API のヘッダー関係のメッセージを表す定数
    Public Const HDM_FIRST As Integer = &H1200
    ''' <summary>
    ''' HDM_FIRST plus 11 gives &amp;H120B; the W forms match the Unicode entry point and
    ''' marshalling used below.
    ''' </summary>
    Public Const HDM_GETITEMW As Integer = (HDM_FIRST + 11)
    Public Const HDM_GETITEM As Integer = HDM_GETITEMW
    'ヘッダーコントロールのコマンドを送信するメッセージ
    Public Const HDM_SETITEMW As Integer = (HDM_FIRST + 12)
    Public Const HDM_SETITEM As Integer = HDM_SETITEMW
    'ヘッダーコントロールのコマンドを送信するメッセージ

    'ListViewコントロールの左上隅に取得するヘッダーコントロール
    Public Const LVM_FIRST As Integer = &H1000
    Public Const LVM_GETHEADER As Integer = (LVM_FIRST + 31)
    'ListViewコントロールの左上隅に取得するヘッダーコントロール

    'SendMessageのオーバーロード宣言
    <DllImport("user32.dll", _
               EntryPoint:="SendMessageW", _
               ExactSpelling:=True, _
               CharSet:=CharSet.Unicode)> _
    Public Shared Function SendMessage(ByVal hwnd As IntPtr, _
                                      ByVal msg As Integer, _
                                      ByVal wParam As Integer, _
                                      ByVal lParam As IntPtr) _
                                      As IntPtr
    End Function

    ''' <summary>
    ''' This overload passes HDITEM by reference so the header can fill it in, and a nonzero result
    ''' becomes True.
    ''' </summary>
    <DllImport("user32.dll", _
               EntryPoint:="SendMessageW", _
               ExactSpelling:=True, _
               CharSet:=CharSet.Unicode)> _
    Public Shared Function SendMessage(ByVal hwnd As IntPtr, _
                                      ByVal msg As Integer, _
                                      ByVal wParam As Integer, _
                                      ByRef lParam As Win32.HDITEM) _
                                      As Boolean
    End Function
    ''' <summary>
    ''' Sequential layout keeps the fields in the native HDITEM order, so they must not be
    ''' reordered; Unicode marshals pszText as a wide string.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, _
                  CharSet:=CharSet.Unicode)> _
    Public Structure HDITEM
        Public mask As Integer
        Public cxy As Integer
        Public pszText As String
        Public hbm As IntPtr
        Public cchTextMax As Integer
        Public fmt As Integer
        Public lParam As IntPtr
        Public iImage As Integer
        Public iOrder As Integer
        Public type As Integer
        Public pvFilter As IntPtr
    End Structure

    Private Sub New()
    End Sub

    ''HDM_GETITEM メッセージをヘッダー コントロールへ送信するラッパーメソッド
    Public Shared Function Header_GetItem(ByVal hwnd As IntPtr, _
                                         ByVal index As Integer, _
                                         ByRef phdi As Win32.HDITEM) _
                                         As Boolean
        ' The mask in phdi must name the fields wanted, for example HDI_FORMAT to receive fmt.
        Return SendMessage(hwnd, Win32.HDM_GETITEM, index, phdi)
    End Function

    'HDM_SETITEM メッセージをヘッダー コントロールへ送信するラッパーメソッド
    Public Shared Function Header_SetItem(ByVal hwnd As IntPtr, _
                                        ByVal index As Integer, _
                                        ByVal hdi As Win32.HDITEM) _
                                        As Boolean
        ' hdi arrives by value, so the ByRef overload works on this method's copy and nothing
        ' written back reaches the caller.
        Return SendMessage(hwnd, Win32.HDM_SETITEM, index, hdi)
    End Function

    Public Shared Function ListView_GetHeader(ByVal hwnd As IntPtr) As IntPtr
        Return SendMessage(hwnd, Win32.LVM_GETHEADER, 0, IntPtr.Zero)
    End Function
End Class
