/*
 * Grasshopper components that take geometry plus a reference (a curve, a plane or a centre point),
 * build an affine transform from it and write out a transformed copy of the input. Each
 * SolveInstance reads its inputs by index, returns early with no output when an input is missing
 * or invalid, and duplicates the geometry so the transform works on a copy. In the versions that
 * also output a transform, the transform is written before the geometry is checked, so it is still
 * produced when the optional geometry input is empty. The mirror component reflects a point
 * through the closest point on a curve, or through the curve's tangent line. Classes whose
 * Exposure returns hidden stay loadable under their own GUIDs.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino;
using Grasshopper;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;


namespace LinearXForms
{
	/// <summary>
	/// Obsolete component.
	/// </summary>
	public class Component_MirrorCurve_OBSOLETE : GH_Component
	{
		/// <summary>
		/// The base constructor takes, in order, name, nickname, description, tab and panel; the
		/// other components use the same order.
		/// </summary>
		public Component_MirrorCurve_OBSOLETE()
			: base("曲线镜像", "Mirror", "镜像曲线上的点。", "变换", "变形"){}
		/// <summary>
		/// Hidden exposure keeps the component out of the toolbar, while files that already use it
		/// can still load it.
		/// </summary>
		public override GH_Exposure Exposure
		{
			get { return GH_Exposure.hidden; }
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddPointParameter(   "点",         "P", "要镜像的点", GH_ParamAccess.item);
			pManager.AddCurveParameter(   "曲线",       "C", "镜像曲线", GH_ParamAccess.item);
			pManager.AddBooleanParameter( "切线", "T", "镜像切线(若true，镜像行为扩展到曲线末端外)", GH_ParamAccess.item, true);
		}

		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddPointParameter( "点", "P" , "已镜像的点", GH_ParamAccess.item);
			pManager.AddNumberParameter("距离", "D", "镜像距离",GH_ParamAccess.item);
		}

		/// <summary>
		/// Reflects the input point through a foot point F, using mirror = F + (F - input), and
		/// reports the distance from the input to its mirror image, which is twice the distance to
		/// F. For example, with input (0,2,0) and the X axis as the curve, F is (0,0,0), the mirror
		/// is (0,-2,0) and D is 4.
		/// </summary>
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			Point3d input = Point3d.Unset;
			Curve crv = null; 
			bool tangent = true;

			// Any missing input ends the solve with no outputs set.
			if( !DA.GetData( 0, ref input ) ) return;
			if(!DA.GetData( 1, ref crv ) ) return;
			if(!DA.GetData( 2, ref tangent ) ) return;
			if(!input.IsValid) return;
			if(!crv.IsValid) return;
			double  rc = 0.0;
			// rc receives the curve parameter of the closest point, and every later step evaluates
			// the curve at that parameter.
			if(!crv.ClosestPoint(input, out rc))
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线相最近点操作失败");
				return;
			}else
			{
				Point3d pt = crv.PointAt(rc);
				// When T is false, F is the closest curve point itself. Past the end of an open
				// curve, F stays at the end point, so the mirror there turns around that point.
				if(tangent)
				{
					Vector3d tangentvec = crv.TangentAt(rc);
					// The line runs from the closest point along the tangent. Projecting with
					// limitToFiniteSegment = false treats it as infinite, so the foot point can
					// lie beyond the curve's ends, which is the extended behaviour the T input
					// describes.
					Line      output = new Line(pt, (pt+tangentvec));
					//线投影
					//投影点
					pt = output.ClosestPoint(input,false);
					//这时候的点是我们需要计算的点
					Point3d mirrorpt = pt + (pt-input);
					DA.SetData(0, mirrorpt);
					DA.SetData(1, input.DistanceTo(mirrorpt));
				}else
				{
					Point3d mirrorpt = pt + (pt-input);
					DA.SetData(0, mirrorpt);
					DA.SetData(1, input.DistanceTo(mirrorpt));
				}
			}
		}

		/// <summary>
		/// The GUID identifies the component in saved documents, so it must not change.
		/// </summary>
		public override System.Guid ComponentGuid
		{
			get { return new Guid("{F8452DC8-AEA6-4654-A72F-C0FD62626D36}"); }
		}

		protected override System.Drawing.Bitmap Icon
		{
			get { return XformComponents.Properties.Resources.CurveMirror_24x24; }
		}
	}
    public class Component_Project_OBSOLETE : GH_Component
    {
        public Component_Project_OBSOLETE()
          : base("投影", "投影", "将一个对象投影到平面上。", "变换", "仿射")
        {
        }
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPlaneParameter("平面", "P", "投影平面", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已投影的几何体", GH_ParamAccess.item);
        }
        /// <summary>
        /// Orthogonal projection onto the plane. Transform returns a goo that is reassigned rather
        /// than changed in place, so the result is taken from its return value.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            Plane p = Plane.Unset;

            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetData(1, ref p)) { return; }

            if (!p.IsValid) return;
            // The transform runs on a duplicate so the upstream goo keeps its value.
            IGH_GeometricGoo geometryout = geometry.DuplicateGeometry();

            Transform projection = Transform.PlanarProjection(p);

            geometryout = geometryout.Transform(projection);


            DA.SetData(0, geometryout);
        }

    


        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.hidden; }
        }
        public override System.Guid ComponentGuid
        {
            get { return new Guid("{24E913C9-7530-436d-B81D-BC3AA27296A4}"); }
        }
        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.Project_24x24; }
        }
    }

    public class Component_Project_OBSOLETE2 : GH_Component
    {
        public Component_Project_OBSOLETE2()
          : base("投影", "投影", "将一个对象投影到平面上。", "变换", "仿射")
        {
        }
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item); pManager[0].Optional = true;
            pManager.AddPlaneParameter("平面", "P", "投影平面", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已投影的几何体", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }
        /// <summary>
        /// Geometry is optional here, so the GetData result for input 0 is ignored and a missing
        /// value leaves geometry null. The Projection transform is output first, so X still carries
        /// data when G is empty.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null; DA.GetData(0, ref geometry);
            Plane p = Plane.Unset; if (!DA.GetData(1, ref p)) { return; }

            if (!p.IsValid) return;

            ITransform projection = new Projection(p);
            DA.SetData(1, projection);

            if (geometry == null) return;
            IGH_GeometricGoo geometryout = geometry.DuplicateGeometry();

            // ToMatrix turns the Grasshopper transform object into the RhinoCommon matrix that goo
            // Transform expects.
            geometryout = geometryout.Transform(projection.ToMatrix());

            DA.SetData(0, geometryout);
        }




        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.hidden; }
        }
        public override System.Guid ComponentGuid
        {
            get { return new Guid("{9025F4CA-159F-4c54-958B-0AAD379DAE77}"); }
        }
        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.Project_24x24; }
        }
    }



    public class Component_Project : GH_Component
	{
		public Component_Project()
			: base("投影", "投影", "将一个对象投影到平面上。", "变换", "仿射"){}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			// The input is generic rather than geometric so that it also accepts vectors, which
			// this component handles on their own path.
			pManager.AddGenericParameter(   "几何体",  "G", "要投影的几何体", GH_ParamAccess.item); pManager[0].Optional = true;
			pManager.AddPlaneParameter  (   "平面",  "P", "投影平面", GH_ParamAccess.item, Plane.WorldXY);
		}

		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddGenericParameter("几何体", "G", "已投影的几何体", GH_ParamAccess.item);
			pManager.AddTransformParameter("变换",    "X", "变换数据",         GH_ParamAccess.item);
		}
		/// <summary>
		/// Vectors and geometric goo are handled separately. Anything else, such as a number,
		/// produces only the transform output.
		/// </summary>
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			IGH_Goo geometry = null; DA.GetData(0, ref geometry);
			Plane p = Plane.Unset; if (!DA.GetData(1, ref p)) { return; }

			if (!p.IsValid) return;

			ITransform projection = new Projection(p);
			DA.SetData(1, projection);

            // Vector3d.Transform applies only the linear part of the matrix and drops translation.
            // The vector is therefore flattened onto the plane's directions, even when the plane's
            // origin is away from the world origin.
            if (geometry is GH_Vector)
            {
                GH_Vector temp = geometry as GH_Vector;
                // The duplicate keeps the vector held upstream unchanged before its Value is
                // overwritten.
                temp = temp.DuplicateVector();
                Vector3d vector = temp.Value;
                vector.Transform(projection.ToMatrix());
                temp.Value = (vector);

                DA.SetData(0, temp);
                return;
            }

            // This as-cast also gives null when the input is empty or is not geometry, and the
            // next line ends the solve in that case.
            IGH_GeometricGoo geometrygeomeric = geometry as IGH_GeometricGoo;
            
			if (geometrygeomeric == null) return;
			IGH_GeometricGoo geometryout = geometrygeomeric.DuplicateGeometry();

			geometryout = geometryout.Transform(projection.ToMatrix());

			DA.SetData(0, geometryout);
		}




		public override GH_Exposure Exposure
		{
			get { return GH_Exposure.secondary; }
		}
		public override System.Guid ComponentGuid
		{
			get { return new Guid("{23285717-156C-468f-A691-B242488C06A6}"); }
		}
		protected override System.Drawing.Bitmap Icon
		{
			get { return XformComponents.Properties.Resources.Project_24x24; }
		}
	}




	public class Component_ProjectAlong : GH_Component
	{
		public Component_ProjectAlong()
			: base("沿向投影", "ProjectA", "沿一个方向将对象投影到平面上。", "变换", "仿射") { }
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddGenericParameter( "几何体", "G", "要投影的几何体", GH_ParamAccess.item); pManager[0].Optional = true;
			pManager.AddPlaneParameter( "平面", "P", "投影平面", GH_ParamAccess.item, Plane.WorldXY);
			pManager.AddVectorParameter("方向", "D", "投影方向", GH_ParamAccess.item, -Vector3d.ZAxis);
		}

		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddGenericParameter  ("几何体",        "G",  "已投影的几何体",         GH_ParamAccess.item);
			pManager.AddTransformParameter("变换",          "X",  "变换数据",         GH_ParamAccess.item);
		}
		/// <summary>
		/// Builds up to three transforms from ProjectMatrix, collects them in one GH_Transform in
		/// the order T0, T1, T2, and applies their combined matrix to a copy of the geometry.
		/// </summary>
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			IGH_Goo geometry = null; DA.GetData(0, ref geometry);
			Plane   plane    = Plane.Unset; if ( !DA.GetData(1, ref plane) ) {return;} if ( !plane.IsValid ) return;
			Vector3d direc    = Vector3d.Unset; if ( !DA.GetData(2, ref direc) ) {return;} if ( !direc.IsValid ) return;

			ITransform T0; ITransform T1; ITransform T2;

			// This fails when the direction lies in the plane or the internal construction cannot
			// be completed. Both outputs are then left empty.
			if (!ProjectMatrix(plane, direc, out T0, out T1, out T2))
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "投影是无效的");
				return;
			}

			// Create a gh_transform object
			GH_Transform tramsformout = new GH_Transform();
			// T1 and T2 are null when the direction is along the plane normal, so only the
			// non-null pieces are added.
			if (T0 != null) tramsformout.CompoundTransforms.Add(T0);
			if (T1 != null) tramsformout.CompoundTransforms.Add(T1);
			if (T2 != null) tramsformout.CompoundTransforms.Add(T2);
			// ClearCaches makes Value, used below, get recomputed from the compound list that was
			// just filled.
			tramsformout.ClearCaches();

			DA.SetData(1, tramsformout);

			IGH_GeometricGoo geometrygeomeric = geometry as IGH_GeometricGoo;

			if (geometrygeomeric == null) return;
			IGH_GeometricGoo geometryout = geometrygeomeric.DuplicateGeometry();

			geometryout = geometryout.Transform(tramsformout.Value);

			DA.SetData(0, geometryout);
		}

		// Q&D implementation of General Projection algorithm 
		private bool ProjectMatrix(Plane P, Vector3d D, out ITransform T0, out ITransform T1, out ITransform T2)
		{
			// All three outputs start as null, so a caller can tell which pieces were set,
			// including on the false returns.
			T0 = null;
			T1 = null;
			T2 = null;

			// A direction within 0.01 degrees of lying in the plane never meets the plane, so the
			// projection is rejected.
			if(P.ZAxis.IsPerpendicularTo(D,RhinoMath.ToRadians(0.01))) return false;

			// When D is along the normal, an ordinary orthogonal projection onto P is the whole
			// answer.
			T0 = new Projection(P);
			// IsParallelTo returns a non-zero value for both parallel and antiparallel vectors, so
			// D may point either way along the normal.
			if (P.ZAxis.IsParallelTo(D, RhinoMath.ToRadians(0.01)) != 0) return true;

			Plane initialWorld = P;
			// This auxiliary plane shares P's origin and is perpendicular to D. Projecting
			// orthogonally onto it matches projecting along D, up to a rotation and stretch back
			// into P.
			Plane projectionPlane = new Plane(P.Origin, -D);

			Vector3d  Z1 = initialWorld.ZAxis;
			Vector3d  Z0 = projectionPlane.ZAxis;

			// phi is the tilt between the two planes. For example, with P = WorldXY and D =
			// (1,0,-1), Z0 is (-1,0,1)/√2, Z1 is (0,0,1) and phi is 45 degrees.
			double phi = Vector3d.VectorAngle(Z1, Z0);

			Line intersection;
			// Both planes pass through P's origin and are not parallel, since that case returned
			// earlier, so the intersection line passes through that origin.
			if (!Rhino.Geometry.Intersect.Intersection.PlanePlane(initialWorld, projectionPlane, out intersection))
			{
				return false;
			}

			Plane interWorld = initialWorld;

			// X runs along the hinge line between the planes, and Y = X × Z lies in P
			// perpendicular to the hinge. Y is the only direction that the tilt shortens, and the
			// scale below stretches along it.
			interWorld.XAxis = intersection.UnitTangent;
			interWorld.YAxis = Vector3d.CrossProduct(interWorld.XAxis, interWorld.ZAxis);
			// theta = 90° - phi, so sin(theta) = cos(phi). That is the ratio by which a length in
			// P, measured perpendicular to the hinge, shrinks when projected onto the auxiliary
			// plane.
			var theta = Math.PI / 2 - phi;

			double sin_theta = Math.Sin(theta);

			// The guard stops the division below from producing an unbounded factor.
			if (Math.Abs(sin_theta) < 1e-32)
			{
				return false;
			}

			// For phi = 45 degrees, factor = 1/0.7071 ≈ 1.414. For phi = 60 degrees it is 2.
			var factor = 1 / sin_theta;

			// This replaces the projection onto P set at the earlier step. Geometry is first
			// flattened onto the plane perpendicular to D.
			T0 = new Projection(projectionPlane);
            // Turns Z0 onto Z1 about P's origin, which lies on the hinge line, so the flattened
            // geometry is brought into P without moving the hinge.
            T1 = new Rotation(interWorld.Origin, Z0, Z1);
            // Stretching only along interWorld's Y by 1/cos(phi) restores the length lost across
            // the hinge, which completes the projection along D.
            T2 = new Scale(interWorld, 1, factor, 1);

			return true;
		}

		public override GH_Exposure Exposure
		{
			// The component is listed in the secondary section and also flagged obscure.
			get { return GH_Exposure.secondary | GH_Exposure.obscure; }
		}
		public override System.Guid ComponentGuid
		{
			get { return new Guid("{06D7BC4A-BA3E-4445-8AB5-079613B52F28}"); }
		}
		protected override System.Drawing.Bitmap Icon
		{
			get { return XformComponents.Properties.Resources.ProjectAlong_24x24; }
		}
	}

    public class Component_Scale_OBSOLETE : GH_Component
    {
        public Component_Scale_OBSOLETE()
          : base("缩放", "缩放", "在全部方向均匀地缩放对象。", "变换", "仿射")
        {
        }
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPointParameter("中心", "C", "缩放的中心", GH_ParamAccess.item, Point3d.Origin);
            pManager.AddNumberParameter("系数", "F", "缩放系数", GH_ParamAccess.item, 0.5);
        }
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已缩放的几何体", GH_ParamAccess.item);
        }
        /// <summary>
        /// Factor 0 is rejected because it would collapse everything onto the centre. Negative
        /// factors pass, and -1 reflects the geometry through the centre point.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            Point3d origin = Point3d.Unset;
            double factor = double.NaN;

            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetData(1, ref origin)) { return; }
            if (!DA.GetData(2, ref factor)) { return; }

            if (!origin.IsValid) return;
            // IsValidDouble rejects NaN, infinities and RhinoMath's unset value, which ends the
            // solve quietly.
            if (!RhinoMath.IsValidDouble(factor)) return;
            if (factor == 0.0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法用为0的系数进行缩放");
                return;
            }

            IGH_GeometricGoo geometryout = geometry.DuplicateGeometry();
            Transform scale = Transform.Scale(origin, factor);

            geometryout = geometryout.Transform(scale);

            DA.SetData(0, geometryout);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.hidden; }
        }
        public override System.Guid ComponentGuid
        {
            get { return new Guid("{4F0DFAC8-6C61-40ef-AD41-AAD84533F382}"); }
        }
        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.Scale_24x24; }
        }
    }

    public class Component_Scale : GH_Component, IGH_InitCodeAware
    {
        public Component_Scale()
          : base("缩放", "缩放", "在全部方向均匀地缩放对象。", "变换", "仿射")
        {
        }

        /// <summary>
        /// Init code typed when the component is created is assigned to input index 2, the scale
        /// factor.
        /// </summary>
        void IGH_InitCodeAware.SetInitCode(string code)
        {
            base.AssignInitCodeToInputParameter(2, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item); pManager[0].Optional = true;
            pManager.AddPointParameter("中心", "C", "缩放的中心", GH_ParamAccess.item, Point3d.Origin);
            pManager.AddNumberParameter("系数", "F", "缩放系数", GH_ParamAccess.item, 0.5);
        }
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已缩放的几何体", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null; DA.GetData(0, ref geometry);
            Point3d origin = Point3d.Unset; if (!DA.GetData(1, ref origin)) { return; } if (!origin.IsValid) return;
            // As in the older version, an invalid factor returns without a message, and only zero
            // raises a warning.
            double factor = double.NaN; if (!DA.GetData(2, ref factor)) { return; } if (!RhinoMath.IsValidDouble(factor)) return;
            if (factor == 0.0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法用为0的系数进行缩放");
                return;
            }

            // For a uniform factor, only the plane's origin matters, so world-aligned axes at the
            // centre point are enough.
            ITransform scale = new Scale(new Plane(origin, Vector3d.XAxis, Vector3d.YAxis), factor);
            DA.SetData(1, scale);

            // The transform output is already set at this point, so an empty G input still yields
            // X.
            if (geometry == null) return;
            IGH_GeometricGoo geometryout = geometry.DuplicateGeometry();

            geometryout = geometryout.Transform(scale.ToMatrix());

            DA.SetData(0, geometryout);
        }


        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }
        public override System.Guid ComponentGuid
        {
            get { return new Guid("{4D2A06BD-4B0F-4c65-9EE0-4220E4C01703}"); }
        }
        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.Scale_24x24; }
        }
    }

    public class Component_ScaleNU_OBSOLETE : GH_Component
    {
        public Component_ScaleNU_OBSOLETE()
          : base("不等比缩放", "不等比缩放", "用不统一的系数来缩放对象。", "变换", "仿射")
        {
        }
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPlaneParameter("平面", "P", "基准平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddNumberParameter("X", "X", "X向上的缩放系数", GH_ParamAccess.item, 1.0);
            pManager.AddNumberParameter("Y", "Y", "Y向上的缩放系数", GH_ParamAccess.item, 1.0);
            pManager.AddNumberParameter("Z", "Z", "Z向上的缩放系数", GH_ParamAccess.item, 1.0);
        }
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已缩放的几何体", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }
        /// <summary>
        /// Every input here is required, and each factor is checked only for validity. A zero
        /// factor is allowed and flattens the geometry onto the base plane along that axis.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            Plane origin = Plane.Unset;
            double Xfactor = double.NaN;
            double Yfactor = double.NaN;
            double Zfactor = double.NaN;

            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetData(1, ref origin)) { return; }
            if (!DA.GetData(2, ref Xfactor)) { return; }
            if (!DA.GetData(3, ref Yfactor)) { return; }
            if (!DA.GetData(4, ref Zfactor)) { return; }

            if (!origin.IsValid) return;
            if (!RhinoMath.IsValidDouble(Xfactor)) return;
            if (!RhinoMath.IsValidDouble(Yfactor)) return;
            if (!RhinoMath.IsValidDouble(Zfactor)) return;

            IGH_GeometricGoo geometryout = geometry.DuplicateGeometry();
            // The factors act along the base plane's own axes, centred on its origin, not along
            // the world axes.
            Transform scale = Transform.Scale(origin, Xfactor, Yfactor, Zfactor);

            geometryout = geometryout.Transform(scale);

            DA.SetData(0, geometryout);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.hidden; }
        }
        public override System.Guid ComponentGuid
        {
            get { return new Guid("{7753FB03-C1F1-4dbe-8557-F01E23AA3B20}"); }
        }
        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.ScaleNU_24x24; }
        }
    }

    public class Component_ScaleNU : GH_Component
    {
        public Component_ScaleNU()
          : base("不等比缩放", "不等比缩放", "用不统一的系数来缩放对象。", "变换", "仿射")
        {
        }
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item); pManager[0].Optional = true;
            pManager.AddPlaneParameter("平面", "P", "基准平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddNumberParameter("X缩放", "X", "X向上的缩放系数", GH_ParamAccess.item, 1.0);
            pManager.AddNumberParameter("Y缩放", "Y", "Y向上的缩放系数", GH_ParamAccess.item, 1.0);
            pManager.AddNumberParameter("Z缩放", "Z", "Z向上的缩放系数", GH_ParamAccess.item, 1.0);
        }
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已缩放的几何体", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // The geometry input is optional, so its GetData result is not checked, and the
            // remaining inputs still gate the solve.
            IGH_GeometricGoo geometry = null; DA.GetData(0, ref geometry);
            Plane origin = Plane.Unset; double Xfactor = double.NaN; double Yfactor = double.NaN; double Zfactor = double.NaN;

            if (!DA.GetData(1, ref origin)) { return; }
            if (!DA.GetData(2, ref Xfactor)) { return; }
            if (!DA.GetData(3, ref Yfactor)) { return; }
            if (!DA.GetData(4, ref Zfactor)) { return; }

            if (!origin.IsValid) return;
            if (!RhinoMath.IsValidDouble(Xfactor)) return;
            if (!RhinoMath.IsValidDouble(Yfactor)) return;
            if (!RhinoMath.IsValidDouble(Zfactor)) return;

            // For example, with WorldXY and X = 2, Y = 1, Z = 1, the point (1,1,1) maps to
            // (2,1,1).
            ITransform scale = new Scale(origin, Xfactor, Yfactor, Zfactor);
            DA.SetData(1, scale);

            if (geometry == null) return;
            IGH_GeometricGoo geometryout = geometry.DuplicateGeometry();

            geometryout = geometryout.Transform(scale.ToMatrix());

            DA.SetData(0, geometryout);
        }

        /// <summary>
        /// Primary exposure puts this version in the first section of its panel, while the older
        /// variant stays hidden.
        /// </summary>
        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }
        public override System.Guid ComponentGuid
        {
            get { return new Guid("{290F418A-65EE-406a-A9D0-35699815B512}"); }
        }
        protected override System.Drawing.Bitmap Icon
        {
            get { return XformComponents.Properties.Resources.ScaleNU_24x24; }
        }
    }
}
