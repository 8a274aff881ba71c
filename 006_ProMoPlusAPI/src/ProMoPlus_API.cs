using Microsoft.VisualBasic;
using SpreadsheetGear;
using SpreadsheetGear.Windows.Forms;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
namespace ProMoPlus_API
{
    public class PMCurrency
    {
        public string Code;
        public string Description;
        public double RateVsEuro;
        public double PositiveCashFlow;
        public double NegativeCashFlow;

        public PMCurrency(string code, string desc, double rate, double PositiveCashFlow, double NegativeCashFlow)
        {
            this.Code = code;
            this.Description = desc;
            this.RateVsEuro = rate;
            this.PositiveCashFlow = PositiveCashFlow;
            this.NegativeCashFlow = NegativeCashFlow;
        }
    }
    public struct ProjectDocument
    {
        public string FullName;
        public bool IsDirectory;
        public bool IsLink;
        /// <summary>
        /// This overload always describes a file, with isLink telling whether it is a link.
        /// </summary>
        public ProjectDocument(string fullName, bool isLink)
        {
            // A struct constructor must assign every field before use, so the struct is cleared
            // first.
            this = default(ProjectDocument);
            this.FullName = fullName;
            this.IsDirectory = false;
            this.IsLink = isLink;
        }
        /// <summary>
        /// The single-argument overload always describes a directory, which is never a link.
        /// </summary>
        public ProjectDocument(string fullName)
        {
            this = default(ProjectDocument);
            this.FullName = fullName;
            this.IsDirectory = true;
            this.IsLink = false;
        }
    }

    public struct BUInTree
    {
        public int Index;
        public TreeNode BUNode;
        public string FullName; // with the full path  " BU BU1 - Power Cable" 
        public string BUID;
        public string ParentBUID;
        public bool IsContracting;
        public bool IsLeadUnit;
        public bool IsTFCU;
        public bool IsentitledToSalesCom;
        /// <summary>
        /// The workbook can differ from FullName while a project is being loaded or created;
        /// FullName is only updated after saving.
        /// </summary>
        public IWorkbook Workbook; // des fois le workbook peut ne pas correspondre au fullname (ex Loading ou creating nouveau projet), le fullname sera mis a jour qu'apres le save
        /// <summary>
        /// A non-participating unit is kept in the tree so that a consultant can reactivate it.
        /// </summary>
        public bool IsParticipating;  // un consultant a une BU non participante mais il est le seul à pouvoir la réactiver
        public int ColumnInConsoUCC;
        public int ColumnInConsoRisk;
        public string Currency;
        public string ReferenceToRateVSEuro; // la cellule qui contient le cours USD : 1.1234
        public double DefaultSFactor;
        public double DefaultAFactor;
        public int GraphicXPosition;  // l'image du projet paint
        public int GraphicYPosition;   // l'image du projet paint
        public bool HasGotFocusOnce; // pour les click droit paint
        public bool TempIsModified; // pour tester rapidement l'état modifié d'un worbook
        /// <summary>
        /// True only for units locked by the program during checks or report generation, not for
        /// locks taken by a person.
        /// </summary>
        public bool LockedByUser;  // sera true uniquement pour les BU qui ont été lockées programmatiquememt = making RFF, cheking for FI checking for FA, AP ou Alr
    }

    public struct BUOrganisation
    {
        /// <summary>
        /// BUID is an int here but a string in BUInTree, and ParentBUID is a string in both, so
        /// comparisons between the two need a conversion.
        /// </summary>
        public int BUID;
        public string TerrangaCode;
        public string BUName;
        public bool IsTFCU;
        public string ParentBUID;
        public string Currency;
        public double ExchangeRateVSEuro;
        public double DefaultSFactor;
        public double DefaultAFactor;
        public bool IsParticipating;
        public bool IsContracting;
        public bool IsLeadUnit;
        public bool IsentitledToSalesCommission;
        public bool IsNonTSSubcontractor;
    }
    /// <summary>
    /// Contract of a plug-in editor loaded by the host; Properties and XLE_TreeView must always be
    /// filled in.
    /// </summary>
    public interface IExcelEditor
    {
        // Ces deux variables doivent être systematiquement remplies pour EUCC
        Dictionary<string, object> Properties { get; set; }
        TreeView XLE_TreeView { get; set; }

        // Variables que vous pouvez choisir de ne pas renseigner si vous ne déclarez pas l'événement ProjectCreated(). Mais si renseigné c'est mieux pour accéder à ces variables par la suite
        string XLE_ProjectDirectory { get; set; }
        string XLE_VersionAsLetter { get; set; }
        WorkbookView XLE_WorkbookView { get; set; }
        IWorkbookSet XLE_WorkbookSet { get; set; }
        IWorkbook XLE_ConsolidationWorkbook { get; set; }
        ProMoPlusAPI XLE_ProMoPlusAPI { get; set; }
        string MasterCalculationFileName { get; set; }
        string MasterInputFileName { get; set; }
        string XLE_leadBUCode { get; set; }
        string XLE_salesComBUCode { get; set; }
        Dictionary<string, PMCurrency> XLE_Currencies { get; set; }
        BUOrganisation[] XLE_OrganisationOfBUs { get; set; }
        BUInTree[] TreeImage { get; set; }

        string XLE_PrefixOfWorkbooks { get; }
        string XLE_GlobalPassword { get; }
        string XLE_ConsolidationWorbookName { get; }
        string XLE_InputWorkbookNamePrefix { get; }

        // ces méthodes sont dites UCC Core dans le fichier UCC.doc
        void Init();
        bool NeedARebuild();                                  // UCC Core
        string RestoreCalculationWorkbook(IWorkbook SourceWorkbook, ref IWorkbook TargetWorkbook);       // UCC Core
        /// <summary>
        /// The default TreeImageItem is an all-default BUInTree, so Workbook and BUNode are null
        /// unless a real item is passed.
        /// </summary>
        string RestoreInputWorkbook(IWorkbook SourceWorkbook, ref IWorkbook TargetWorkbook, BUInTree TreeImageItem = new BUInTree(), bool WasADuplicatedProject = false);     // UCC Core
        void UpdateConsolidationWorkbookFromProMoPlusImage();  // UCC Core
        void UpdateProMoPlusImageFromCalculationWorkbook();    // UCC Core
        void RangeSelectionChangedInWorkbooks();               // UCC Core
        void StoreConfigurationAsValuesForComparison();        // UCC Core
        void RebuildTreeOrganization(IWorkbook Workbook);      // UCC Core
        void RebuildAllWorkbooks();                            // UCC Core
        bool CheckRulesAnWarn();
        int GetWorkbookStatus(IWorkbook wbk);

        // fonction de post traitement appelées uniquement après un nouveau Project, Save ou Save_As du CalculationWB
        void SetProjectReturnFields(Dictionary<string, object> projectFields);          // UCC Event : Quand un projet est enregistré, demander à EUCC de récupérer des champs
        void ProjectCreated(bool workbooksCopy);      // UCC Event : Vous pouvez renseigner certaines variables si vous le souhaitez = UCC_VersionAsLetter, UCC_ConsolidationWorkbook
        void BeginProjectSaving(string number);       // UCC Event : Ce que vous souhaitez réaliser juste avant l' enregsitrement du Project

        void OnIsEditingChanged(bool isEditing);       // entre en lecture seule. 
    }

    /// <summary>
    /// Hooks around saving a project; each receives and returns the property dictionary for the
    /// given project number.
    /// </summary>
    public interface IPMSavingProject
    {
        Dictionary<string, object> BeforeSavingProject(string PMNumber, Dictionary<string, object> properties);
        Dictionary<string, object> AfterSavingProject(string PMNumber, Dictionary<string, object> properties);
        List<ProjectDocument> GetProjectDocuments(string PMNumber, Dictionary<string, object> properties);
    }
    /// <summary>
    /// Host-side management of a project: locking, saving, loading and the organisation of business
    /// units.
    /// </summary>
    public interface IUCCManagement
    {
        Dictionary<string, object> Properties { get; set; }
        Dictionary<string, object> ProjectReturnFields { get; set; }
        bool CanSaveCalculationWorkbook(int pid, bool isNew);
        bool CanSaveInputWorkbook(string BUcode, bool projectAdminCanSaveThisBU);
        IExcelEditor GetCustomizeLibrary();
        /// <summary>
        /// The ref arguments report whether the project exists, whether it is already locked and by
        /// whom, in addition to the result.
        /// </summary>
        bool LockCalculationWorkbook(int pid, ref bool projectExists, ref bool isLocked, ref string beingEditedBy);
        bool LockInputWorkbook(int pid, int BUid, ref bool projectExists, ref bool isLocked, ref string beingEditedBy);
        void UnLockCalculationWorkbook(int pid);
        void UnLockInputWorkbook(int pid, int BUid);
        /// <summary>
        /// wbkStatusList maps each workbook to the status value returned by
        /// IExcelEditor.GetWorkbookStatus.
        /// </summary>
        void Save(int pid, string projectDir, Dictionary<string, int> wbkStatusList);
        void CheckEUCCProject(int projectID, ref bool projectExists, ref bool isLocked, ref string beingEditedBy, ref DateTime editingDate);
        void CheckEUCCProjectBU(int projectID, int BUid, ref bool projectExists, ref bool isLocked, ref string beingEditedBy, ref DateTime editingDate);
        void RefreshCalculationWorkbookLock(int projectID);
        void RefreshInputWorkbookLock(int projectID, int BUid);

        void LoadAllWorkbooks(int pid, string projectDir, bool loadCalcWbk);
        bool LoadCurrentProject();
        /// <summary>
        /// When locking fails, lockedBUcode names the input workbook that was already locked.
        /// </summary>
        bool LockAllInputWorkbooks(int pid, ref bool projectExists, ref bool isLocked, ref string lockedBUcode, ref string beingEditedBy);
        void UnLockAllInputWorkbooks(int pid);

        string GetChangeUserName();
        bool IsProjectActive { get; set; }
        bool IsCurrentProjectValid { get; }
        string ProjectVerLetter { get; set; }
        DateTime ProjectLastChange { get; set; }
        BUOrganisation[] OrganisationOfBUs { get; set; }
        string LeadBUCode { get; set; }
        string SalesComBUCode { get; set; }
        string ProjectDirectory();
        DateTime GetServerDate();
        /// <summary>
        /// The currencies of the management database, keyed by currency number.
        /// </summary>
        Dictionary<string, PMCurrency> GetCurrencies();
        bool CalculationWorkbookExists(int pid);
        /// <summary>
        /// The password of the Excel editor's workbooks, used by every later save and load.
        /// </summary>
        string EEP { set; }
    }
}
