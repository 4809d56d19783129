''' <summary>
''' Values shared by the pages: the SQL Server instance name and the connection string built from it.
''' </summary>
Public Module PubVar
    Public sDBN As String
    Public strCONN As String
End Module
