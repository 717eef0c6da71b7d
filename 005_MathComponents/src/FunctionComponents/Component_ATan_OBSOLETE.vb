Imports Grasshopper.Kernel


Namespace FunctionComponents


    ''' <summary> Computes the angle whose tangent is the specified number. </summary>
    Public Class Component_ATan_OBSOLETE : Inherits Component_AbstractFunction


#Region "Methods"

        ''' <summary> Initialize the component with the pre-made strings. </summary>
        Public Sub New()

            MyBase.New("反正切", "ATan", "Compute the angle whose tangent is the specified number.", "Scalar", "三角学")
        End Sub


        ''' <summary> Performs the actual operation, taking a single number and returning a number. </summary>
        ''' <param name="x"> Input parameter for the operation. </param>
        ''' <returns> Number resulting from operation. </returns>
        Protected Overrides Function PerformOperation(x As Double) As Double

            ' The result is in radians within [-π/2, π/2]. For example, x = 1 gives about 0.785398
            ' (π/4), ±Infinity gives ±π/2, and NaN gives NaN.
            Return Math.Atan(x)
        End Function


        ''' <summary> Gets the exposure of the Component_ATan in the ribbon. </summary>
        Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure

            Get
                ' Hidden keeps it out of the ribbon while documents already using it can still
                ' load.
                Return GH_Exposure.hidden
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary> Icon representing this Component_ATan. </summary>
        Protected Overrides ReadOnly Property Icon As Drawing.Bitmap

            Get
                Return My.Resources.ArcTangent_24x24
            End Get
        End Property


        '''<summary> Gets the unique ID for this Component_ATan. </summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid

            Get
                ' Saved documents find this component by this GUID, so it must never change.
                Return New Guid("{7B312903-4782-438f-AA37-BA43F5083460}")
            End Get
        End Property


#End Region


    End Class


End Namespace
