''' <summary>
''' Declares clsDataset as a public class that holds no members.
''' </summary>
Public Class clsDataset
End Class
