''' <summary>
''' Custom attribute that carries one command name, passed to its constructor.
''' </summary>
Public Class CommandNameAttribute
    Inherits Attribute
    Public Name As String
    Public Sub New(Name As String)
        Me.Name = Name
    End Sub
End Class
