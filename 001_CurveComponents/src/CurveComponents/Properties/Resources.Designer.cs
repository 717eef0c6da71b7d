namespace CurveComponents.Properties {
    using System.Reflection;
    
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("CurveComponents.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static System.Drawing.Bitmap ConicSection24
        {
            get
            {
                object obj = ResourceManager.GetObject("ConicSection24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap ConicSection24a
        {
            get
            {
                object obj = ResourceManager.GetObject("ConicSection24a", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap ConicSection24b
        {
            get
            {
                object obj = ResourceManager.GetObject("ConicSection24b", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap CurveCO_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurveCO_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap CurveEval24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurveEval24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap CurveEval24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurveEval24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap CurveExtremes_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurveExtremes_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap CurvePointRelation_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurvePointRelation_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap CurvesPointRelation_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("CurvesPointRelation_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        /// <summary>
        ///   Looks up a localized resource of type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap DecomposeCurve_24x24
        {
            get
            {
                object obj = ResourceManager.GetObject("DecomposeCurve_24x24", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap AdjustArc_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("AdjustArc_24x24", resourceCulture);

        internal static System.Drawing.Bitmap AdjustSeam_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("AdjustSeam_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Arc3Pt_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Arc3Pt_24x24", resourceCulture);

        internal static System.Drawing.Bitmap ArcCenter_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("ArcCenter_24x24", resourceCulture);

        internal static System.Drawing.Bitmap ArcLength_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("ArcLength_24x24", resourceCulture);

        internal static System.Drawing.Bitmap ArcSED_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("ArcSED_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Arc_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Arc_24x24", resourceCulture);

        internal static System.Drawing.Bitmap BezierCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("BezierCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap BiArc_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("BiArc_24x24", resourceCulture);

        internal static System.Drawing.Bitmap BlendCurveThroughPoint_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("BlendCurveThroughPoint_24x24", resourceCulture);

        internal static System.Drawing.Bitmap BlendCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("BlendCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap BlendMultipleCurves_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("BlendMultipleCurves_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Catenary_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Catenary_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Circle3Pt_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Circle3Pt_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CircleCNR_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CircleCNR_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CirclePointTan_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CirclePointTan_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CircleTT_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CircleTT_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CircleTanTan2Curves_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CircleTanTan2Curves_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CircleTanTan2_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CircleTanTan2_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CircleTanTanTan_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CircleTanTanTan_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CircleTanTan_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CircleTanTan_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Circle_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Circle_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CollapsePolyline_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CollapsePolyline_24x24", resourceCulture);

        internal static System.Drawing.Bitmap ControlPointLoft_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("ControlPointLoft_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CrvOnSrf_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CrvOnSrf_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveCC_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveCC_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveCVs_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveCVs_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveClosed_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveClosed_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveClosestPoint_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveClosestPoint_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveComponentLibrary => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveComponentLibrary", resourceCulture);

        internal static System.Drawing.Bitmap CurveControlPolygon_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveControlPolygon_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveCurvature_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveCurvature_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveCurveIntersection2_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveCurveIntersection2_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveCurveIntersection_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveCurveIntersection_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveDerivative0 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDerivative0", resourceCulture);

        internal static System.Drawing.Bitmap CurveDerivative1 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDerivative1", resourceCulture);

        internal static System.Drawing.Bitmap CurveDerivative2 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDerivative2", resourceCulture);

        internal static System.Drawing.Bitmap CurveDerivative3 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDerivative3", resourceCulture);

        internal static System.Drawing.Bitmap CurveDerivative4 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDerivative4", resourceCulture);

        internal static System.Drawing.Bitmap CurveDerivative5 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDerivative5", resourceCulture);

        internal static System.Drawing.Bitmap CurveDerivative6 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDerivative6", resourceCulture);

        internal static System.Drawing.Bitmap CurveDerivative7 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDerivative7", resourceCulture);

        internal static System.Drawing.Bitmap CurveDerivatives_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDerivatives_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveDomain_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveDomain_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveEnds_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveEnds_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveEvaluate_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveEvaluate_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveFlip_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveFlip_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveLengthDomain_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveLengthDomain_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveLengthParameter_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveLengthParameter_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveLength_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveLength_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveLineIntersection_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveLineIntersection_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveOffsetLoose_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveOffsetLoose_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveOffset_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveOffset_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurvePlanarity_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurvePlanarity_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurvePlaneIntersection_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurvePlaneIntersection_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurvePointAt_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurvePointAt_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveSegmentLength_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveSegmentLength_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveSelfIntersection_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveSelfIntersection_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveSide_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveSide_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveToPolyline_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveToPolyline_24x24", resourceCulture);

        internal static System.Drawing.Bitmap CurveTorsion_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("CurveTorsion_24x24", resourceCulture);

        internal static System.Drawing.Bitmap DecomposeRectangle_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("DecomposeRectangle_24x24", resourceCulture);

        internal static System.Drawing.Bitmap DimensionAligned_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("DimensionAligned_24x24", resourceCulture);

        internal static System.Drawing.Bitmap DimensionAngleArc_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("DimensionAngleArc_24x24", resourceCulture);

        internal static System.Drawing.Bitmap DimensionAngleCircle_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("DimensionAngleCircle_24x24", resourceCulture);

        internal static System.Drawing.Bitmap DimensionAngleSimple_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("DimensionAngleSimple_24x24", resourceCulture);

        internal static System.Drawing.Bitmap DimensionLine_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("DimensionLine_24x24", resourceCulture);

        internal static System.Drawing.Bitmap DimensionLinear_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("DimensionLinear_24x24", resourceCulture);

        internal static System.Drawing.Bitmap DimensionMarker_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("DimensionMarker_24x24", resourceCulture);

        internal static System.Drawing.Bitmap DimensionSerial_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("DimensionSerial_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Discontinuity_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Discontinuity_24x24", resourceCulture);

        internal static System.Drawing.Bitmap EdgesByClosedness_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("EdgesByClosedness_24x24", resourceCulture);

        internal static System.Drawing.Bitmap EdgesByConcavity_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("EdgesByConcavity_24x24", resourceCulture);

        internal static System.Drawing.Bitmap EdgesByDirection_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("EdgesByDirection_24x24", resourceCulture);

        internal static System.Drawing.Bitmap EdgesByLength_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("EdgesByLength_24x24", resourceCulture);

        internal static System.Drawing.Bitmap EdgesByLinearity_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("EdgesByLinearity_24x24", resourceCulture);

        internal static System.Drawing.Bitmap EdgesByPoint_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("EdgesByPoint_24x24", resourceCulture);

        internal static System.Drawing.Bitmap EdgesFromFaces_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("EdgesFromFaces_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Ellipse_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Ellipse_24x24", resourceCulture);

        internal static System.Drawing.Bitmap ExtendCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("ExtendCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap FilletCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("FilletCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap FilletEdge_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("FilletEdge_24x24", resourceCulture);

        internal static System.Drawing.Bitmap FitCircleToPoints_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("FitCircleToPoints_24x24", resourceCulture);

        internal static System.Drawing.Bitmap FitCrv_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("FitCrv_24x24", resourceCulture);

        internal static System.Drawing.Bitmap FitLineToPoints_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("FitLineToPoints_24x24", resourceCulture);

        internal static System.Drawing.Bitmap FitLoft_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("FitLoft_24x24", resourceCulture);

        internal static System.Drawing.Bitmap ImageGallery_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("ImageGallery_24x24", resourceCulture);

        internal static System.Drawing.Bitmap InCircle_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("InCircle_24x24", resourceCulture);

        internal static System.Drawing.Bitmap InterpCrvWithTangents_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("InterpCrvWithTangents_24x24", resourceCulture);

        internal static System.Drawing.Bitmap InterpCrv_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("InterpCrv_24x24", resourceCulture);

        internal static System.Drawing.Bitmap IsoCurves_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("IsoCurves_24x24", resourceCulture);

        internal static System.Drawing.Bitmap JoinCurves_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("JoinCurves_24x24", resourceCulture);

        internal static System.Drawing.Bitmap KinkyCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("KinkyCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap KnotVector_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("KnotVector_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Line2Pl_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Line2Pl_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Line2Pt_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Line2Pt_24x24", resourceCulture);

        internal static System.Drawing.Bitmap LineAB_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("LineAB_24x24", resourceCulture);

        internal static System.Drawing.Bitmap LineLineIntersection_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("LineLineIntersection_24x24", resourceCulture);

        internal static System.Drawing.Bitmap LinePlaneIntersection_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("LinePlaneIntersection_24x24", resourceCulture);

        internal static System.Drawing.Bitmap LineSDL_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("LineSDL_24x24", resourceCulture);

        internal static System.Drawing.Bitmap LolCats_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("LolCats_24x24", resourceCulture);

        internal static System.Drawing.Bitmap MidPoint_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("MidPoint_24x24", resourceCulture);

        internal static System.Drawing.Bitmap NurbsCurveEx_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("NurbsCurveEx_24x24", resourceCulture);

        internal static System.Drawing.Bitmap NurbsCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("NurbsCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap OffsetOnSurface_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("OffsetOnSurface_24x24", resourceCulture);

        internal static System.Drawing.Bitmap PointListDisplay_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("PointListDisplay_24x24", resourceCulture);

        internal static System.Drawing.Bitmap PointOrderDisplay_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("PointOrderDisplay_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Polyarc_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Polyarc_24x24", resourceCulture);

        internal static System.Drawing.Bitmap PolygonCenter_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("PolygonCenter_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Polygon_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Polygon_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Polygon_Edge_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Polygon_Edge_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Polyline_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Polyline_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Project_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Project_24x24", resourceCulture);

        internal static System.Drawing.Bitmap PullCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("PullCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap RebuildCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("RebuildCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Rectangle2Pt_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Rectangle2Pt_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Rectangle3pt_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Rectangle3pt_24x24", resourceCulture);

        internal static System.Drawing.Bitmap Rectangle_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("Rectangle_24x24", resourceCulture);

        internal static System.Drawing.Bitmap ReducePolyline_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("ReducePolyline_24x24", resourceCulture);

        internal static System.Drawing.Bitmap ShatterCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("ShatterCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap ShortPath_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("ShortPath_24x24", resourceCulture);

        internal static System.Drawing.Bitmap SimplifyCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("SimplifyCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap SmoothPolyline_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("SmoothPolyline_24x24", resourceCulture);

        internal static System.Drawing.Bitmap SplitCurveBRep_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("SplitCurveBRep_24x24", resourceCulture);

        internal static System.Drawing.Bitmap SplitCurveMultipleBRep_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("SplitCurveMultipleBRep_24x24", resourceCulture);

        internal static System.Drawing.Bitmap SteinerEllipse_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("SteinerEllipse_24x24", resourceCulture);

        internal static System.Drawing.Bitmap SubCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("SubCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap TangentCurve_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("TangentCurve_24x24", resourceCulture);

        internal static System.Drawing.Bitmap TrimCurveBRep_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("TrimCurveBRep_24x24", resourceCulture);

        internal static System.Drawing.Bitmap TrimCurveMultipleBRep_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("TrimCurveMultipleBRep_24x24", resourceCulture);

        internal static System.Drawing.Bitmap TrimCurveMultipleRegions_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("TrimCurveMultipleRegions_24x24", resourceCulture);

        internal static System.Drawing.Bitmap TrimCurveRegion_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("TrimCurveRegion_24x24", resourceCulture);

        internal static System.Drawing.Bitmap TweenCurves_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("TweenCurves_24x24", resourceCulture);

        internal static System.Drawing.Bitmap TwoByFourJam_24x24 => (System.Drawing.Bitmap)ResourceManager.GetObject("TwoByFourJam_24x24", resourceCulture);
    }
}
