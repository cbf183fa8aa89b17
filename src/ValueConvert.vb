' Cleans up typed strings. One routine turns loose text into an Integer; the other strips a name
' down to ASCII letters, digits and _-,. for file names. Both filter characters by looking them up
' in an allowed set that has a space in front.
Imports System.Text
Imports System.Windows

Public Class ValueConvert

    Public Class Remove
        Public Const numeric As String = "0123456789"
        Public Const alpha As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Public Const kigou1 As String = "_-,."

        ''' <summary>
        ''' 半角数字のみの文字列を得る
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function forInteger(ByVal value As String) As Integer
            Try
                Dim retVal As Integer = 0
                ' A plain CInt is tried first; only if it throws are the ASCII digits kept. For
                ' example, w800px gives 800, and -5x gives 5 because the sign is dropped. If no
                ' digits remain, or they overflow as in 99999999999, TryParse fails and 0 is
                ' returned.
                Try
                    'まず、そのまま数値に変換してみる
                    retVal = CInt(value)
                Catch ex As Exception
                    '以下、すべての文字を調べて、数値だけを組み立てる
                    Dim s As String = " " & numeric
                    Dim sb As New System.Text.StringBuilder

                    For Each c As Char In value.ToCharArray
                        Dim chr As String = CStr(c)
                        ' The leading space sits at index 0, so IndexOf > 0 accepts only the
                        ' listed characters and rejects spaces themselves.
                        If s.IndexOf(chr) > 0 Then
                            sb.Append(chr)
                        End If
                    Next
                    Integer.TryParse(sb.ToString, retVal)
                End Try
                Return retVal

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' ファイル名に使用可能な文字列のみを得る
        ''' </summary>
        ''' <param name="value">処理対象文字列</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function forAlphaFileName(ByVal value As String) As String
            Dim sb As New StringBuilder
            Try
                Dim s As String = " " & numeric & alpha & kigou1
                ' Example: my pic!.v2 becomes mypic.v2, and non-ASCII letters are dropped as well.
                For Each c As Char In value.ToCharArray
                    Dim chr As String = CStr(c)
                    If s.IndexOf(chr) > 0 Then
                        sb.Append(chr)
                    End If
                Next
                Return sb.ToString

            Catch ex As Exception
                Throw ex
            End Try
        End Function

    End Class

End Class
