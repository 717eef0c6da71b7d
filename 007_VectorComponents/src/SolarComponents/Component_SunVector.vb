' Computes the sun's direction, altitude and above-horizon flag for a latitude/longitude location
' and a time, then expresses the direction in a plane the user supplies. RhinoCommon's
' Sun.SunDirection gives the world vector, which is reversed before altitude and the horizon flag
' are derived from it in world coordinates. Only the direction output is then transformed into the
' local plane.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Namespace SolarComponents

  Public Class Component_SunVector
    Inherits GH_Component

    Public Sub New()
      MyBase.New("太阳入射", "Solar", "Gets the solar incidence vector for a certain time and place", "向量", "向量")
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.SolarIncidence_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As System.Guid
      Get
        Return New System.Guid("{59E1F848-38D4-4CBF-AD7F-40FFC52ACDF5}")
      End Get
    End Property
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddParameter(New Param_LatLonLocation, "Location", "L", "Location on Earth", GH_ParamAccess.item)
      pManager.AddTimeParameter("Time", "T", "Time and date for solar incidence computation", GH_ParamAccess.item)
      pManager.AddPlaneParameter("Orientation", "P", "Local plane (X=East, Y=North)", GH_ParamAccess.item, Rhino.Geometry.Plane.WorldXY)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddVectorParameter("方向", "D", "Solar incidence vector", GH_ParamAccess.item)
      pManager.AddNumberParameter("高度", "E", "Angle between horizon and solar vector", GH_ParamAccess.item)
      pManager.AddBooleanParameter("Horizon", "H", "True if sun is above the horizon", GH_ParamAccess.item)
      pManager.AddColourParameter("色彩", "C", "Colour suggestion", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      'Get time and location
      Dim loc As GH_LonLatCoordinate = Nothing
      Dim timestamp = Date.Now
      Dim plane = Rhino.Geometry.Plane.Unset
      ' A missing input ends the solution without outputs.
      If Not DA.GetData(0, loc) Then Exit Sub
      If Not DA.GetData(1, timestamp) Then Exit Sub
      If Not DA.GetData(2, plane) Then Exit Sub

      'Compute sun orientation in world coords
      Dim sunWorld = Rhino.Render.Sun.SunDirection(loc.Latitude, loc.Longitude, timestamp)
      ' After reversal, the Z component is zero or negative when the sun is above the horizon,
      ' which is what the H output tests.
      sunWorld.Reverse()

      'Measure altitude
      Dim altitude = (Math.PI / 2.0) - Rhino.Geometry.Vector3d.VectorAngle(sunWorld, -Rhino.Geometry.Vector3d.ZAxis)
      DA.SetData(1, altitude)
      DA.SetData(2, sunWorld.Z <= 0)

      'Transform sun orientation to local coords
      Dim trans = Rhino.Geometry.Transform.PlaneToPlane(Rhino.Geometry.Plane.WorldXY, plane)
      sunWorld.Transform(trans)

      'Output
      DA.SetData(0, sunWorld)
    End Sub

  End Class
End Namespace
