''' <summary>Appends one line a message to GoPano.log in the program's folder.</summary>
Public Class Logger
    Public Enum MessageType
        Err
    End Enum

    ''' <summary>Writes time, type, message and the exception's type, tab-separated.</summary>
    Public Shared Sub LogWrite(message As String, type As MessageType, ex As Exception)
        Dim line As String = String.Join(vbTab, Now.ToString("yyyy/MM/dd HH:mm:ss"), type.ToString, message, ex.GetType.FullName)
        File.AppendAllText(Path.Combine(AppContext.BaseDirectory, "GoPano.log"), line & Environment.NewLine)
    End Sub
End Class
