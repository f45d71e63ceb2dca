Namespace clsLicense
    ''' <summary>
    ''' This copy's licensee details, from the program's settings.
    ''' </summary>
    Public Class License
        ''' <summary>
        ''' Each property reads its setting on every access and keeps no copy of its own, so a
        ''' setting changed while the program runs shows on the next read.
        ''' </summary>
        Public ReadOnly Property CustomerName() As String
            Get
                Return My.Settings.cfgCustomerName
            End Get
        End Property

        ''' <summary>
        ''' The ID values are returned as the settings hold them, with no check for an empty or
        ''' malformed value.
        ''' </summary>
        Public ReadOnly Property CustomerID() As String
            Get
                Return My.Settings.cfgCustomerID
            End Get
        End Property

        Public ReadOnly Property ProductName() As String
            Get
                Return My.Settings.cfgProductName
            End Get
        End Property

        Public ReadOnly Property ProductID() As String
            Get
                Return My.Settings.cfgProductID
            End Get
        End Property

        Public ReadOnly Property CopyID() As String
            Get
                Return My.Settings.cfgCopyID
            End Get
        End Property
    End Class
End Namespace
