' Declares MultiColumnCombo as Friend, visible only inside its assembly, with no members.
Namespace Prilelia.Excelerator.Shared.UserControls
Friend Class MultiColumnCombo

End Class
End Namespace
