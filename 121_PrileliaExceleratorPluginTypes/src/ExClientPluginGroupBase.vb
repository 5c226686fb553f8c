''' <summary>
''' Abstract IExClientCustomGroup base that leaves subclasses to supply the group caption and its
''' plugin list.
''' </summary>
Public MustInherit Class ExClientPluginGroupBase
    Implements IExClientCustomGroup


    Public MustOverride ReadOnly Property GroupCaption As String Implements IExClientCustomGroup.GroupCaption

    Public MustOverride ReadOnly Property Plugins As IList(Of IExClientPlugin) Implements IExClientCustomGroup.Plugins


End Class
