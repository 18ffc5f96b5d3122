' Holds the code layout and field names one master file type declares in
' TELTANORDataSpecAttribute. It is built anew on each read of CodeSpecInt, and it is consumed when
' reply records become table rows and when codes are padded for lookups.
Imports LorroZo.TELTANORNetBase
Imports LorroZo.TELTANORNetBase.TELTANORSocketProxy
Imports LorroZo.TELTANORNetBase.Shared
Imports LorroZo.QSSNET.Controls

Partial Public NotInheritable Class MasterfileDataCacheNonStatic


    Partial Public Class MasterfileCodeSpec
        ''' <summary>
        ''' Code formatting and field names taken from TELTANORDataSpecAttribute. An empty
        ''' DescFieldName, DistFieldName or YearFieldName means that field is not read when rows
        ''' are built.
        ''' </summary>
        Public Sub New(codeLen As Integer,
                       paddingChar As Char,
                       padRight As Boolean,
                       codeFieldName As String,
                       descFieldName As String,
                       DistFieldName As String,
                       YearFieldName As String,
                       MasterFileDisplayName As String)

            Me.CodeLength = codeLen
            Me.CodePaddingChar = paddingChar
            Me.CodePadRight = padRight
            Me.CodeFieldName = codeFieldName
            Me.DescFieldName = descFieldName
            Me.DistFieldName = DistFieldName
            Me.YearFieldName = YearFieldName
            Me.MasterFileDisplayName = MasterFileDisplayName

        End Sub
        Private _DistFieldName As String

        Private _YearFieldName As String

        Private _MasterFileDisplayName As String

        ''' <summary>
        ''' Names K's public field copied into the STR_GetAllDist column. It must match exactly, or
        ''' building rows throws.
        ''' </summary>
        Public Property DistFieldName As String
            Get
                Return (_DistFieldName)
            End Get
            Set(value As String)
                _DistFieldName = value
            End Set
        End Property
        ''' <summary>
        ''' Names K's public field copied into the STR_GetAllYear column, under the same exact-match
        ''' rule.
        ''' </summary>
        Public Property YearFieldName As String
            Get
                Return (_YearFieldName)
            End Get
            Set(value As String)
                _YearFieldName = value
            End Set
        End Property
        ''' <summary>
        ''' Returned by the base class's MasterFileDisplayName and not used when rows are built.
        ''' </summary>
        Public Property MasterFileDisplayName As String
            Get
                Return (_MasterFileDisplayName)
            End Get
            Set(value As String)
                _MasterFileDisplayName = value
            End Set
        End Property
    End Class

End Class
