/*
 * Drags a single-line or multiline text along a polyline during a point prompt. Each time, the
 * text snaps to the closest point on the polyline and turns to follow the curve. Sampler reads the
 * cursor and records the point only when it has moved. Update then uses that stored point to set
 * the text's anchor and angle. TextInfo keeps a text's position, alignment point, rotation and
 * whether it uses non-default justification.
 */
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.EditorInput;
using ZwSoft.ZwCAD.Geometry;
using System;

using ZwSoft.ZwCAD.Runtime;


namespace BelreZo
{
    class TextInfo
    {
        public Point3d Position { get; }
        public Point3d Alignment { get; }
        public bool IsAligned { get; }
        public double Rotation { get;}
        
        public TextInfo(DBText text)
        {
            this.Position = text.Position;
            // Any justification other than BaseLeft counts as aligned.
            this.IsAligned = text.Justify != AttachmentPoint.BaseLeft;
            this.Alignment = text.AlignmentPoint;
            this.Rotation = text.Rotation;
        }
    }




    class TextJig : EntityJig
    {
        #region Fields/properties
        DBText text;
        MText mtext;
        Polyline pline;
        Point3d dragPt;
        Plane plane;
        Database db;
        #endregion

        #region Constructor
        public TextJig(DBText text, Polyline pline)
            : base(text)
        {
            this.text = text;
            this.pline = pline;

            // The tangent angle is measured on this plane, so rotation is relative to the
            // polyline's own normal.
            this.plane = new Plane(Point3d.Origin, pline.Normal);
            this.db = HostApplicationServices.WorkingDatabase;
        }
        public TextJig(MText mtext, Polyline pline)
            : base(mtext)
        {
            this.mtext = mtext;
            this.pline = pline;

            this.plane = new Plane(Point3d.Origin, pline.Normal);
            this.db = HostApplicationServices.WorkingDatabase;
        }

        #endregion

        #region Jig overrides
        // Handles cursor movement
        protected override SamplerStatus Sampler(JigPrompts prompts)
        {
            JigPromptPointOptions jigOpts =  new JigPromptPointOptions("\nΣημείο τοποθέτησης του κειμένου: ");
            jigOpts.UserInputControls = (UserInputControls.Accept3dCoordinates |  UserInputControls.UseBasePointElevation |  UserInputControls.NullResponseAccepted);
            PromptPointResult pr = prompts.AcquirePoint(jigOpts);
            if (pr.Status == PromptStatus.Cancel)
            {
                return SamplerStatus.Cancel;
            }
            else if (pr.Value.IsEqualTo(this.dragPt))
            {
                return SamplerStatus.NoChange;
            }
            else
            {
                this.dragPt = pr.Value;
                return SamplerStatus.OK;
            }
        }

        // Updates the entity, based on new cursor position
        protected override bool Update()
        {
            // Passing false stops the polyline from being extended, so the text stays on drawn
            // segments even when the cursor is past an end.
            Point3d pt = pline.GetClosestPointTo(this.dragPt, false);

            // For example, a tangent at 200 degrees has a negative cosine, so 180 degrees is added
            // and the text reads left to right.
            double ang = pline.GetFirstDerivative(pt).AngleOnPlane(this.plane);

            // Make sure the text isn't drawn upside down
            if (Math.Cos(ang) < 0.0) ang += Math.PI;

            if (this.text != null)
            {
                this.text.AlignmentPoint = pt;
                this.text.Rotation = ang;

                // Recomputes Position from the new AlignmentPoint so the justified text lands on
                // the point.
                this.text.AdjustAlignment(db);
            }
            else if (this.mtext != null)
            {
                this.mtext.Location = pt;
                this.mtext.Rotation = ang;

                // Puts the mtext's bottom centre on the polyline point.
                this.mtext.Attachment = AttachmentPoint.BottomCenter;
            }
            
            // True tells the jig to redraw the entity.
            return true;
        }
        #endregion
    }
}
