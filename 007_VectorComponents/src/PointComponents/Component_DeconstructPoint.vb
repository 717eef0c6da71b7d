' Splits a single point into its X, Y and Z world coordinates, one number per output. A missing or
' invalid point sets no outputs.
Imports System
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters

Imports Rhino
Imports Rhino.Geometry

Namespace PointComponents
    Public Class Component_DeconstructPoint : Inherits GH_Component
        '''
        ''' Initializes a new instance of the Component_DeconstructPoint class.
        '''
        Public Sub New()
            MyBase.New("解构", "pDecon", _
                "将点解构成其组成部分。", "向量", "点")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.AddPointParameter("点", "P", "连入点", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddNumberParameter("X部分", "X", "点{x}部分", GH_ParamAccess.item)
            pManager.AddNumberParameter("Y部分", "Y", "点{y}部分", GH_ParamAccess.item)
            pManager.AddNumberParameter("Z部分", "Z", "点{z}部分", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim pt As Point3d = Point3d.Unset

            If Not DA.GetData(0, pt) Then Return
            ' Point3d.Unset counts as invalid, so an unresolved input leaves all three outputs
            ' empty rather than emitting the unset sentinel values.
            If Not pt.IsValid Then Return

            ' Coordinates are read in world space; no plane or frame is involved.
            DA.SetData(0, pt.X)
            DA.SetData(1, pt.Y)
            DA.SetData(2, pt.Z)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.PointComponents_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{9ABAE6B7-FA1D-448c-9209-4A8155345841}")
            End Get
        End Property

        ''' <summary>
        ''' Extra search terms, so the component can be found by words such as Decompose or
        ''' Coordinates.
        ''' </summary>
        Public Overrides ReadOnly Property Keywords() As IEnumerable(Of String)
            Get
                Return New String() {"XYZ", "Decompose", "Coordinates"}
            End Get
        End Property
    End Class
End Namespace
