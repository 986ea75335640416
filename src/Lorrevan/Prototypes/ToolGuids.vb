Namespace Lorrevan.Prototypes
''' <summary>
''' The Guids of the Lorrevan prototype tools.
''' </summary>
Friend Class ToolGuids
  Friend Const TrimGroupName As String = "A179B4AE-E0B6-4440-A5C9-8A200B33BCBC"
  Friend Const SaveGuids As String = "018072EA-6A22-404C-B65E-F0B2157DCD43"
  Friend Const WeightWatcher As String = "FDA15C15-F24D-43A1-AD35-540359C45B22"
End Class
End Namespace
