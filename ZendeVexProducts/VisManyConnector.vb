Imports Visio = Microsoft.Office.Interop.Visio

Partial Public Class VisManyConnector

	''' <summary>
	''' Drops one Dynamic connector for each item in one DropMany and keeps its shape ID.
	''' </summary>
	Private Sub _dropConnsAndSetIds()
		Dim mstIndex As Short = _getConnMstIndex()
		Dim mastersToDrop As Array = Array.CreateInstance(GetType(Object), _conns.Count)
		Dim xyArray As Array = Array.CreateInstance(GetType(Double), _conns.Count * 2)
		For i As Integer = 0 To _conns.Count - 1
			mastersToDrop.SetValue(mstIndex, i)
		Next
		Dim idArray As Array = Nothing
		_visPage.DropMany(mastersToDrop, xyArray, idArray)
		For i As Integer = 0 To _conns.Count - 1
			DirectCast(_conns(i), VisManyConnectItem).ConnId = CShort(idArray.GetValue(i))
		Next
	End Sub

	''' <summary>
	''' Glues every connector in one SetFormulas: four cells each, the object type of the shapes at
	''' both ends and the connector's begin and end triggers.
	''' </summary>
	Private Sub _setConnectionFormulas()
		_cellIDs = Array.CreateInstance(GetType(Short), _conns.Count * 16)
		_formulas = Array.CreateInstance(GetType(Object), _conns.Count * 4)
		_iCellIdIndex = 0
		_iFormulaIndex = 0
		For Each connItem As VisManyConnectItem In _conns
			_setFromShapeObjTypeformula(connItem)
			_setToShapeObjTypeformula(connItem)
			_setBegTriggerFormula(connItem)
			_setEndTriggerFormula(connItem)
		Next
		_visPage.SetFormulas(_cellIDs, _formulas, 0)
	End Sub
End Class
