' Stand-in for the Chilkat Zip component, which no registry serves. Chilkat's UnlockComponent is its
' purchase/trial check: this stand-in refuses every unlock code, and like a component that was never
' unlocked, every other call fails with a LastErrorText that says so.
Public Class Zip
    Private Const NotUnlocked As String = "The Chilkat Zip component is not unlocked; this stand-in accepts no unlock code."

    Public Property Encryption As Integer
    Public Property EncryptKeyLength As Integer
    Public Property AppendFromDir As String
    Public Property LastErrorText As String = ""

    Public Function UnlockComponent(ByVal unlockCode As String) As Boolean
        Return Refuse()
    End Function

    Public Function NewZip(ByVal zipPath As String) As Boolean
        Return Refuse()
    End Function

    Public Sub SetPassword(ByVal password As String)
        Refuse()
    End Sub

    Public Function AppendFiles(ByVal filePattern As String, ByVal recurse As Boolean) As Boolean
        Return Refuse()
    End Function

    Public Function WriteZipAndClose() As Boolean
        Return Refuse()
    End Function

    Public Function OpenZip(ByVal zipPath As String) As Boolean
        Return Refuse()
    End Function

    Public Function Extract(ByVal dirPath As String) As Boolean
        Return Refuse()
    End Function

    Public Sub CloseZip()
        Refuse()
    End Sub

    Private Function Refuse() As Boolean
        LastErrorText = NotUnlocked
        Return False
    End Function
End Class
