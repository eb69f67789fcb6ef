/*
 * Places a block reference on a polyline while the user drags. Sampler records each new cursor
 * point, and Update moves the block to the closest polyline point there and turns it to the
 * tangent angle. Update must set Position and Rotation before it reads BlockTransform, so the
 * attribute geometry follows the new placement.
 */
using System.Collections.Generic;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.EditorInput;
using ZwSoft.ZwCAD.Geometry;

namespace BelreZo
{
    /// <summary>
    /// Drags a block reference along a polyline, turned to the polyline's tangent; each attribute
    /// is placed from its definition's geometry under the block's new transform.
    /// </summary>
    class BlockJig : EntityJig
    {
        BlockReference blRef;
        Polyline pline;
        Point3d dragPt;
        Plane plane;
        Dictionary<AttributeReference, TextInfo> attInfos;

        public BlockJig(BlockReference blRef, Polyline pline, Dictionary<AttributeReference, TextInfo> attInfos)
            : base(blRef)
        {
            this.blRef = blRef;
            this.pline = pline;
            this.attInfos = attInfos;
            // The tangent angle is measured in a plane that has the polyline's normal, so it is
            // the angle within the polyline's own plane.
            this.plane = new Plane(Point3d.Origin, pline.Normal);
        }

        protected override SamplerStatus Sampler(JigPrompts prompts)
        {
            JigPromptPointOptions jigOpts = new JigPromptPointOptions("\nΣημείο τοποθέτησης του block: ");
            jigOpts.UserInputControls = (UserInputControls.Accept3dCoordinates | UserInputControls.UseBasePointElevation | UserInputControls.NullResponseAccepted);
            PromptPointResult pr = prompts.AcquirePoint(jigOpts);
            if (pr.Status == PromptStatus.Cancel)
            {
                return SamplerStatus.Cancel;
            }
            else if (pr.Value.IsEqualTo(this.dragPt))
            {
                // When the cursor has not moved, Update is not called and nothing is redrawn.
                return SamplerStatus.NoChange;
            }
            else
            {
                this.dragPt = pr.Value;
                return SamplerStatus.OK;
            }
        }

        protected override bool Update()
        {
            // Passing false stops the search from extending past the polyline's ends, so the block
            // stays on the polyline itself.
            Point3d pt = pline.GetClosestPointTo(this.dragPt, false);
            double ang = pline.GetFirstDerivative(pt).AngleOnPlane(this.plane);
            blRef.Position = pt;
            blRef.Rotation = ang;
            // This is read only after the position and rotation are set above.
            Matrix3d mat = blRef.BlockTransform;
            foreach (var att in attInfos)
            {
                att.Key.Position = att.Value.Position.TransformBy(mat);
                if (att.Value.IsAligned)
                {
                    att.Key.AlignmentPoint = att.Value.Alignment.TransformBy(mat);
                    att.Key.AdjustAlignment(blRef.Database);
                }
                // The definition's own rotation is kept as an offset from the tangent.
                att.Key.Rotation = att.Value.Rotation + ang;
            }
            return true;
        }
    }
}
