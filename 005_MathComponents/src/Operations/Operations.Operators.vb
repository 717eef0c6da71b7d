' Declares a delegate type that combines two quick-cast Grasshopper values into one quick-cast
' result.
Imports Grasshopper.Kernel

Namespace Operations
  Friend Delegate Function OperatorDelegate(ByVal a As Types.IGH_QuickCast, ByVal b As Types.IGH_QuickCast) As Types.IGH_QuickCast
End Namespace
