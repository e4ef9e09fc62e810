''' <summary>
''' 共通DBクラス: ログ出力、システム日付
''' The log is one plain text file, clsCommDB.log, in the program's folder.
''' </summary>
Public Class mclsCommDB
    Public mintSYSDATE As Integer       'システム日付 yyyyMMdd
    Public mintSYSDATE_Time As Integer  'システム時刻 HHmmss

    Private ReadOnly mstrLogPath As String = Path.Combine(AppContext.BaseDirectory, "clsCommDB.log")

    ''' <summary>
    ''' システム日付　取得
    ''' </summary>
    Public Sub pfcGetSysdate()
        Dim dtmNow As DateTime = Now
        mintSYSDATE = CInt(dtmNow.ToString("yyyyMMdd"))
        mintSYSDATE_Time = CInt(dtmNow.ToString("HHmmss"))
    End Sub

    ''' <summary>
    ''' ログ出力: one line, the date and time then the message.
    ''' </summary>
    Public Sub psbログ出力(ByVal strMessage As String)
        File.AppendAllText(mstrLogPath, Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & strMessage & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' エラーログ出力: the program id, the SQL that failed and the exception's message when one is given.
    ''' </summary>
    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
        psbログ出力("ERROR " & strPGMID & ", SQL:" & strSQL & If(ex Is Nothing, "", ", " & ex.Message))
    End Sub
End Class
