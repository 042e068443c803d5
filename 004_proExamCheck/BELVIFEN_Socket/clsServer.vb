''' <summary>一台教師機: its address and computer name, and the last connection failure (starts "").</summary>
Public Class clsServer
    Public Property ServerIP As String = ""
    Public Property ServerName As String = ""
    Public Property sMessage As String = ""
End Class
