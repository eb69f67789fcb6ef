/*
 * Registers the TN_ commands for the CAD host. Most of them first check a license for either the
 * Basic product (TopoNoesis) or the Pro product (TopoNoesisPro), then forward to a command class
 * in another module. Three factories build these classes: BelreZo.Commands, FenviVex.Commands and
 * ObvaTec.clsObvaTec. Each factory calls Locker.CheckLicensePointLimit and returns null when the
 * license is invalid, so the null-conditional call makes the command a silent no-op. The first two
 * factories also store the licensed point limit in a static field before the call is made.
 * TN_SHOWLICENSE and TN_LOADMENU read the installed version instead of checking a license.
 */
using SydevexCadLoader.Attributes;
using ZwSoft.ZwCAD.Runtime;

namespace TopoNoesis
{
    [CadCommandContainer]
    public class Commands
    {
        /// <summary>
        /// Only the version strings "Basic" and "Pro" lead anywhere; any other value, including an
        /// unreadable one, ends the command without output.
        /// </summary>
        [CommandMethod("TN_SHOWLICENSE")]
        public void ShowLicense()
        {
            var version = Locker.ReadVersion();
            if(version == "Basic")
                Locker.ShowLicense(Product.TopoNoesis);
            else if (version == "Pro")
                Locker.ShowLicense(Product.TopoNoesisPro);
        }

        /// <summary>
        /// The manual requires the Basic license, which Pro users are checked against as well.
        /// </summary>
        [CommandMethod("TN_OpenManual")]
        public void OpenManual()
        {
            string strSrcName = "TopoNoesis.pdf";
            if (!Locker.CheckLicense(Product.TopoNoesis)) { return; }
            // The PDF is looked up one folder above the executing assembly, in Help: an assembly
            // in folder bin leads to bin\..\Help\TopoNoesis.pdf, the Help folder beside bin.
            var strLibraryFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), @"..\", "Help", strSrcName);
            if (System.IO.File.Exists(strLibraryFileName))
            {
                System.Diagnostics.Process.Start(strLibraryFileName);
            }
            else
            {
                // A missing file is reported in a message box whose caption is the file name;
                // nothing is thrown.
                System.Windows.Forms.MessageBox.Show("Το αρχείο δεν βρέθηκε", strSrcName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
            }
        }

        #region BelreZo
        
        /// <summary>
        /// Returns a fresh BelreZo.Commands per invocation, or null when the license check fails,
        /// so no command object exists and nothing runs.
        /// </summary>
        private BelreZo.Commands CSharpCommandClass(Product product)
        {
            var (isValid, pointLimit) = Locker.CheckLicensePointLimit(product);
            if(isValid)
            {
                BelreZo.Commands commands = new BelreZo.Commands();

                // PointLimit is static, so it is set on the class rather than on this instance; it
                // applies to every BelreZo.Commands and keeps its value until the next licensed
                // command overwrites it.
                BelreZo.Commands.PointLimit = pointLimit;
                return commands;
            }
            else
                return null;
        }

        [CommandMethod("TN_GeneralSettings")]
        public void GeneralSettings()
        {
            // Commands from here through TN_ImageImport need only the Basic product.
            CSharpCommandClass(Product.TopoNoesis)?.GeneralSettings();
        }

        [CommandMethod("TN_Raport")]
        public void Raport()
        {
            CSharpCommandClass(Product.TopoNoesis)?.Raport();
        }

        [CommandMethod("TN_CreateTable")]
        public void Createtable()
        {
            CSharpCommandClass(Product.TopoNoesis)?.CreateTable();
        }

        [CommandMethod("TN_CreateLayers")]
        public void CreateLayers()
        {
            CSharpCommandClass(Product.TopoNoesis)?.CreateLayers();
        }

        [CommandMethod("TN_BlockPlacement")]
        public void BlockPlacement()
        {
            CSharpCommandClass(Product.TopoNoesis)?.BlockPlacement();
        }

        [CommandMethod("TN_GrowBlocks")]
        public void GrowBlocks()
        {
            CSharpCommandClass(Product.TopoNoesis)?.GrowBlocks();
        }

        [CommandMethod("TN_ShrinkBlocks")]
        public void ShrinkBlocks()
        {
            CSharpCommandClass(Product.TopoNoesis)?.ShrinkBlocks();
        }

        [CommandMethod("TN_UpdateColorsByLayer")]
        public void UpdateColorsBylayer()
        {
            CSharpCommandClass(Product.TopoNoesis)?.UpdateColorsPointListByLayer();
        }

        [CommandMethod("TN_UpdateColorsFromDescription")]
        public void UpdateColorsFromDescription()
        {
            CSharpCommandClass(Product.TopoNoesis)?.UpdateColorsPointListByDescription();
        }

        [CommandMethod("TN_PointAt0")]
        public void PointAt0()
        {
            CSharpCommandClass(Product.TopoNoesis)?.PointAt0();
        }

        [CommandMethod("TN_PointAtZ")]
        public void PointAtZ()
        {
            CSharpCommandClass(Product.TopoNoesis)?.PointAtZ();
        }

        [CommandMethod("TN_FindPoint")]
        public void FindPoint()
        {
            CSharpCommandClass(Product.TopoNoesis)?.FindPoint();
        }

        [CommandMethod("TN_ImageImport")]
        public void ImageImport()
        {
            CSharpCommandClass(Product.TopoNoesis)?.ImageImport();
        }

        [CommandMethod("TN_LN")]
        public void LayerNext()
        {
            // From this command to the end of the region, the Pro product is checked.
            CSharpCommandClass(Product.TopoNoesisPro)?.LayerNext();
        }

        [CommandMethod("TN_RN")]
        public void RymoNext()
        {
            CSharpCommandClass(Product.TopoNoesisPro)?.RymoNext();
        }

        [CommandMethod("TN_EXPORTTOWORD")]
        public void ExportToTxt()
        {
            // The command typed is TN_EXPORTTOWORD, while the method reached is ExportToTxt.
            CSharpCommandClass(Product.TopoNoesisPro)?.ExportToTxt();
        }

        [CommandMethod("TN_ProjectPoints")]
        public void ProjectPoints()
        {
            CSharpCommandClass(Product.TopoNoesisPro)?.ProjectPoints();
        }

        [CommandMethod("TN_RotateTextFromLine")]
        public void RotateTextFromLine()
        {
            // The two rotate commands route to the ...ToPolyline methods, not to names matching
            // the command.
            CSharpCommandClass(Product.TopoNoesisPro)?.RotateTextToPolyline();
        }

        [CommandMethod("TN_RotateBlockFromLine")]
        public void RotateBlockFromLine()
        {
            CSharpCommandClass(Product.TopoNoesisPro)?.RotateBlockToPolyline();
        }
        #endregion

        #region TopoDTM
        /// <summary>
        /// Same pattern as CSharpCommandClass, for FenviVex.Commands: null on an invalid license,
        /// otherwise a new instance after setting the static PointLimit.
        /// </summary>
        private FenviVex.Commands DTMCommandClass(Product product)
        {
            var (isValid, pointLimit) = Locker.CheckLicensePointLimit(product);

            if (isValid)
            {
                FenviVex.Commands commands = new FenviVex.Commands();
                FenviVex.Commands.PointLimit = pointLimit;
                return commands;
            }
            
            return null;
        }

        [CommandMethod("TN_DTMS")]
        public void DTMS()
        {
            // DTMS and TN_LABELCONTOURS need the Basic license; every other terrain command below
            // needs Pro.
            DTMCommandClass(Product.TopoNoesis)?.DTMS();
        }

        [CommandMethod("TN_LABELCONTOURS")]
        public void LabelContours()
        {
            DTMCommandClass(Product.TopoNoesis)?.LabelContours();
        }

        [CommandMethod("TN_DTMSECTION")]
        public void DtmSection()
        {
            DTMCommandClass(Product.TopoNoesisPro)?.DtmSection();
        }

        [CommandMethod("TN_EXPORTSECTION")]
        public void ExportSection()
        {
            DTMCommandClass(Product.TopoNoesisPro)?.ExportSection();
        }

        [CommandMethod("TN_CHECKINTERSECTIONS")]
        public void CheckIntersections()
        {
            DTMCommandClass(Product.TopoNoesisPro)?.CheckIntersections();
        }

        [CommandMethod("TN_CHECKPOLYWITHNOPOINTS")]
        public void CheckPolyWithNoPoints()
        {
            // TN_CHECKPOLYWITHNOPOINTS maps to GetPolyPointWithNoPoints and
            // TN_CHECKPOINTSCLOSETOPOLY to GetPointsCloseToPoly.
            DTMCommandClass(Product.TopoNoesisPro)?.GetPolyPointWithNoPoints();
        }

        [CommandMethod("TN_CHECKPOINTSCLOSETOPOLY")]
        public void CheckPointsCloseToPoly()
        {
            DTMCommandClass(Product.TopoNoesisPro)?.GetPointsCloseToPoly();
        }

        [CommandMethod("TN_SAMPLEPOINTS")]
        public void SamplePoints()
        {
            DTMCommandClass(Product.TopoNoesisPro)?.SamplePoints();
        }

        [CommandMethod("TN_GRIDSAMPLEPOINTS")]
        public void GridSamplePoints()
        {
            DTMCommandClass(Product.TopoNoesisPro)?.GridSamplePoints();
        }

        [CommandMethod("TN_SHOWHEIGHT")]
        public void ShowHeight()
        {
            DTMCommandClass(Product.TopoNoesisPro)?.ShowHeight();
        }

        [CommandMethod("TN_NCREATE3DBRKLINES")]
        public void NCreate3DBreaklines()
        {
            DTMCommandClass(Product.TopoNoesisPro)?.Create3dBreaklines();
        }

        [CommandMethod("TN_SAMPLESECTION")]
        public void SampleSection()
        {
            DTMCommandClass(Product.TopoNoesisPro)?.SampleSection();
        }
        #endregion

        #region ObvaTec

        /// <summary>
        /// Only the validity flag is used; the point limit from the same check is discarded, and
        /// nothing is set on clsObvaTec.
        /// </summary>
        ObvaTec.clsObvaTec ObvaTecCommands(Product product)
        {
            if (Locker.CheckLicensePointLimit(product).Item1)
                return new ObvaTec.clsObvaTec();
            else
                return null;
        }

        [CommandMethod("TN_LOADMENU")]
        public void GLOADMENU()
        {
            // No license check here: the menu loads for any version, with true passed only when
            // the version reads exactly "Pro".
            var version = Locker.ReadVersion();
            // A new clsObvaTec is made on each call, as in ObvaTecCommands.
            var utils = new ObvaTec.clsObvaTec();
            utils.GLOADMENU(version == "Pro");
        }

        [CommandMethod("TN_CONTROLIMAGEFREEZE")]
        public void CONTROLIMAGEFREEZE()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.CONTROLIMAGEFREEZE();
        }

        [CommandMethod("TN_SEARCHFORIMAGE")]
        public void SEARCHFORIMAGE()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.FindImages();
        }

        [CommandMethod("TN_EXPORTTFW")]
        public void EXPORTTFW()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.EXPORTTFW();
        }

        [CommandMethod("TN_MERGELAYERS")]
        public void MERGELAYERS()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.MERGELAYERS();
        }

        [CommandMethod("TN_LAYCAT")]
        public void LAYCAT()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.LAYCAT();
        }

        [CommandMethod("TN_CHANGEIMAGELOC")]
        public void CHANGEIMAGELOC()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.ChangeImageLocation();
        }

        [CommandMethod("TN_FD")]
        public void FD()
        {
            // TN_FD maps to DISPLAYFILEBYNAME.
            ObvaTecCommands(Product.TopoNoesisPro)?.DISPLAYFILEBYNAME();
        }

        [CommandMethod("TN_SetBMPoint")]
        public void SetBMPoint()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.TwSetBMPoint();
        }

        [CommandMethod("TN_TEXT2FILE")]
        public void TEXT2FILE()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.TEXT2FILE();
        }

        [CommandMethod("TN_ReplaceString")]
        public void ReplaceString()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.ReplaceString();
        }

        [CommandMethod("TN_PD2")]
        public void PD2()
        {
            // PD2 and PD3 forward to lowercase pd2 and pd3.
            ObvaTecCommands(Product.TopoNoesisPro)?.pd2();
        }

        [CommandMethod("TN_PD3")]
        public void PD3()
        {
            ObvaTecCommands(Product.TopoNoesisPro)?.pd3();
        }

        [CommandMethod("TN_SetGEPoint")]
        public void SetGEPoint()
        {
            // This command and TN_ModelKanavos check the Basic product, unlike the rest of this
            // region, which needs Pro.
            ObvaTecCommands(Product.TopoNoesis)?.TwSetGEPoint();
        }

        [CommandMethod("TN_ModelKanavos")]
        public void ModelKanavos()
        {
            ObvaTecCommands(Product.TopoNoesis)?.TwModelKanavos();
        }
        #endregion

    }
}
