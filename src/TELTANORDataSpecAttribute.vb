'this class mirrors the class in a code file in QSSNETBase, because namespaces
'could not be shared between files.

Namespace Global.LorroZo.TELTANORNetBase

''' <summary>
''' Attribute that carries a code's length, padding settings, field names and a display name as
''' metadata, read back wherever the attribute is applied.
''' </summary>
Public Class TELTANORDataSpecAttribute : Inherits Attribute

    Public Property CodeLength() As Integer

    Public Property CodePaddingChar() As Char

    Public Property CodePadRight() As Boolean

    Public Property CodeFieldName() As String

    Public Property DescFieldName() As String

    Public Property DistFieldName() As String

    Public Property YearFieldName() As String

    Public Property MasterFileDisplayName() As String

    ''' <summary>
    ''' All eight values are required positionally and stored without any checks, so a negative
    ''' length or Nothing strings are kept as given.
    ''' </summary>
    Public Sub New(ByVal codeLen As Integer, ByVal paddingChar As Char, _
                   ByVal padRight As Boolean, ByVal codeFieldName As String, _
                   ByVal descFieldName As String, ByVal DistFieldName As String, _
                   ByVal YearFieldName As String, ByVal MasterFileDisplayName As String)
        Me.CodeLength = codeLen
        Me.CodePaddingChar = paddingChar
        Me.CodePadRight = padRight
        ' VB names are case-insensitive, so several parameters shadow their properties, and the Me
        ' prefix is what makes each line assign the property instead of the parameter itself.
        Me.CodeFieldName = codeFieldName
        Me.DescFieldName = descFieldName
        Me.DistFieldName = DistFieldName
        Me.YearFieldName = YearFieldName
        Me.MasterFileDisplayName = MasterFileDisplayName
    End Sub

End Class

End Namespace
