' Example host: does the host application's part for the add-in and no more. It creates the add-on
' module and asks whether it is enabled, lists the add-in's template tools with their Name and
' Enabled, and shows the palette's control bound to a player of the host stand-in.

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Simplebim.Prototypes

Module Program

    <STAThread>
    Sub Main()
        Application.Run(New HostForm)
    End Sub

End Module

Public Class HostForm
    Inherits Form

    Private ReadOnly _addon As New AddonPrototypes
    Private ReadOnly _tools As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
    Private ReadOnly _status As New Label With {.Dock = DockStyle.Top, .Height = 24}

    Public Sub New()
        Text = "Example host"
        Size = New Size(760, 420)
        _tools.Columns.Add("Tool", 300)
        _tools.Columns.Add("Enabled", 80)

        Dim palette As New paletteHVACSubSystemSelector
        palette.SetPlayer(New SingleModelPlayer(New ModelView(New Model(New Cube))))
        Dim control = palette.UserControl
        control.Dock = DockStyle.Right

        Controls.Add(_tools)
        Controls.Add(control)
        Controls.Add(_status)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        _status.Text = String.Format("Add-on '{0}' enabled: {1}", _addon.Name, _addon.Enabled)

        For Each type In GetType(AddonPrototypes).Assembly.GetTypes().Where(Function(t) GetType(ITemplateModule2).IsAssignableFrom(t))
            Dim tool = DirectCast(Activator.CreateInstance(type), ITemplateModule2)
            _tools.Items.Add(New ListViewItem({tool.Name, tool.Enabled.ToString()}))
        Next
    End Sub

End Class
