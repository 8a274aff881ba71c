' Exports a plan of two linked tasks inside a group to an XML project file through
' InterfaceMsProject. It then reads the file back and checks that every task and group name is
' present and that at least one predecessor link was written.
Imports System.IO
Imports System.Xml.Linq
Imports Ixdaza.Gantt

Public Class GarvaNorTests

    <Fact>
    Public Sub PlannerExportsAnMsProjectXmlListingItsTasksAndLinks()
        Dim monday As New Date(2024, 3, 4)
        Using f As New Form, g As New Gantt With {.Dock = DockStyle.Fill}
            f.Controls.Add(g)
            Dim design = g.AddTask(monday, monday.AddDays(2), "Design")
            Dim build = g.AddTask(monday.AddDays(2), monday.AddDays(4), "Build")
            build.AddDependence(design)
            Dim phase = g.AddGroup("Phase")
            phase.AddChild(design)
            phase.AddChild(build)
            g.AutoMoveItems()
            ' A GUID in the file name keeps separate runs from writing the same file.
            Dim file = Path.Combine(Path.GetTempPath(), "export_" & Guid.NewGuid().ToString("N") & ".xml")
            ' The test treats an empty returned string as a successful export.
            Assert.Equal("", New GarvaNor.InterfaceMsProject().BuildMSProjectFile(g, True, True, False, file, New List(Of String)))
            Dim xml = XDocument.Load(file)
            ' Elements are matched on LocalName, so whatever XML namespace the file declares does
            ' not affect the lookup.
            Dim names = xml.Descendants().Where(Function(e) e.Name.LocalName = "Name").Select(Function(e) e.Value).ToList()
            Assert.Contains("Design", names)
            Assert.Contains("Build", names)
            Assert.Contains("Phase", names)
            Assert.NotEmpty(xml.Descendants().Where(Function(e) e.Name.LocalName = "PredecessorLink"))
        End Using
    End Sub

End Class
