' Holds an item's ID, description and parent ID, trimmed, and wraps it in a tree node whose text
' joins the ID and description.
Imports System.Windows.Forms


Imports System.ComponentModel

Public Class DropDownTreeViewData
    Public strID As String
    Public strDescription As String
    Public strParentID As String

    Public Sub New(ByVal ID As String, ByVal Description As String, ByVal ParentID As String)
        ' Calling Trim on Nothing throws, so each argument must be non-null.
        strID = ID.Trim
        strDescription = Description.Trim
        strParentID = ParentID.Trim
    End Sub

End Class

Public Class DropDownTreeViewNode
    Inherits System.Windows.Forms.TreeNode

    Public Data As DropDownTreeViewData

    Public Sub New(ByVal value As DropDownTreeViewData)
        ' ID "A1" and description "Pump" give node text "A1 - Pump".
        MyBase.New(value.strID & " - " & value.strDescription)
        Me.Data = value
    End Sub

End Class
