Namespace Quick_Devis.NET
''' <summary>
''' The first edition (LicenseVersion.QDV7Versions, as clGuiWrapper.Version gives it) that offers a
''' feature of the estimate window: the planning of the project (formula editor, Gantt tasks,
''' column editing) from the small business edition, the resources engine (resource chart,
''' resources, skills, WBS variables) from the enterprise edition.
''' </summary>
Friend Enum BuildVersion
    ProjectManagement = LorsaTro.Common.LicenseVersion.QDV7Versions.Small
    ComputationEngine = LorsaTro.Common.LicenseVersion.QDV7Versions.Enterprise
End Enum
End Namespace
