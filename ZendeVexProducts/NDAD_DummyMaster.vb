' Builds a simple Visio master when a drawing lacks one. It picks an outline by master name,
' scales it to a fixed size and draws it as a single polyline inside a new master. Each outline is
' a flat list of x,y pairs inside a unit square, so scaling multiplies every number by the same
' factor. Names without an outline of their own get the shared fallback outline.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Public Class NDAD_DummyMaster
#Region " ---- Master outlines ----"
	''' <summary>
	''' Each array alternates x and y values between 0 and 1, so its length must stay even for
	''' DrawPolyline to read it as pairs.
	''' </summary>
	Private Shared _outlineComputer() As Double = New Double() {0, 0, 0.9375, 0.3802, 0.9375, 1, 0.0651, 1, 0.0651, 0.3802, 0.3151, 0.3802, _
		0.3151, 0.3021, 0, 0.3021, 0, 0, 1, 0, 1, 0.3021, 0.6875, 0.3021, _
		0.6875, 0.3802, 0.6875, 0.3802}

	Private Shared _outlineContainer() As Double = New Double() {0, 0, 1, 0, 1, 0.8742, _
		0.4967, 0.8742, 0.4967, 1, 0, 1, 0, 0}

	Private Shared _outlineDomain() As Double = New Double() {0, 0, 0, 0.1749, 0.0234, 0.1749, _
		0.0234, 0.1436, 0.3125, 0.1436, 0.3125, 0.0209, 0.3307, 0.0209, 0.3307, 0, _
		0.638, 0, 0.737, 0.1123, 0.737, 0.201, 0.8828, 0.201, 1, 0.3394, _
		1, 0.9713, 0.974, 0.9791, 0.974, 1, 0.5964, 1, 0.5, 0.8877, _
		0.5, 0.9713, 0.4766, 0.9765, 0.4766, 1, 0.0964, 1, 0, 0.8799}

	Private Shared _outlineUser() As Double = New Double() {0, 0, 0.87, 0.1488, 0.8359, 0.1723, 0.7678, 0.1828, _
		0.7183, 0.1697, 0.7183, 0.235, 0.8235, 0.2402, 0.8793, 0.2585, 0.904, 0.4308, _
		1, 0.4726, 0.8762, 0.5953, 0.9412, 0.6371, 0.9226, 0.7337, 0.9071, 0.7546, _
		0.9443, 0.7676, 0.9474, 0.8225, 0.8452, 0.9217, 0.7307, 0.9817, 0.6068, 1, _
		0.3901, 0.9922, 0.3096, 0.9661, 0.1393, 0.8799, 0.0526, 0.8016, 0, 0.6162, _
		0.0093, 0.4439, 0.0929, 0.2977, 0.2817, 0.2298, 0.2817, 0.1488, 0.1176, 0.0862, _
		0.3653, 0.0548, 0.5542, 0, 0.7121, 0.0261}

	Private Shared _outlineGroup() As Double = New Double() {0, 0, 0.2949, 0.8672, 0.2333, 0.8438, 0.1051, 0.7682, _
		0.041, 0.7005, 0, 0.5391, 0.0077, 0.388, 0.0718, 0.2604, 0.2128, 0.2005, _
		0.2128, 0.1302, 0.0897, 0.0729, 0.2769, 0.0469, 0.4179, 0, 0.5385, 0.0208, _
		0.6564, 0.1302, 0.6308, 0.1484, 0.5795, 0.1589, 0.5436, 0.1484, 0.5436, 0.1849, _
		0.6718, 0.1406, 0.7897, 0.1641, 0.9051, 0.2682, 0.8795, 0.2891, 0.8308, 0.2995, _
		0.7923, 0.2865, 0.7923, 0.3438, 0.8718, 0.3464, 0.9128, 0.362, 0.9308, 0.5104, _
		1, 0.5469, 0.9103, 0.651, 0.959, 0.6875, 0.9436, 0.7708, 0.9333, 0.7891, _
		0.959, 0.7995, 0.9615, 0.8464, 0.8872, 0.9323, 0.8026, 0.9844, 0.7103, 1, _
		0.5513, 0.9922, 0.4923, 0.9688, 0.3667, 0.8958, 0.341, 0.8698}

	Private Shared _outlineOther() As Double = New Double() {0, 0, 0.2344, 0.9427, 0.0573, 0.7656, 0.1979, 0.625, _
		0, 0.625, 0, 0.375, 0.1979, 0.375, 0.0573, 0.2344, 0.2344, 0.0573, _
		0.375, 0.1979, 0.375, 0, 0.625, 0, 0.625, 0.1979, 0.7656, 0.0573, 0.9427, _
		0.2344, 0.8021, 0.375, 1, 0.375, 1, 0.625, 0.8021, 0.625, 0.9427, _
		0.7656, 0.7656, 0.9427, 0.625, 0.8021, 0.625, 1, 0.375, 1, 0.375, _
		0.8021, 0.375, 0.8021}

#End Region

	''' <summary>
	''' Adds a master of that name to the drawing, outlined from the table that fits the name and
	''' sized half an inch, or 12 mm in a metric drawing, and sets it up as a NetDoc AD shape.
	''' </summary>
	Public Shared Function MakeDummyMaster(ByVal masterName As String, ByVal visDoc As Visio.Document, ByVal bMetric As Boolean) As Visio.Master
		Dim outline() As Double
		' Select Case compares strings exactly, so only names spelled like the NDADMasterNames
		' constants get their own outline.
		Select Case masterName
			Case NDADMasterNames.Computer : outline = _outlineComputer
			Case NDADMasterNames.Container : outline = _outlineContainer
			Case NDADMasterNames.Domain : outline = _outlineDomain
			Case NDADMasterNames.User : outline = _outlineUser
			Case NDADMasterNames.Group : outline = _outlineGroup
			Case Else : outline = _outlineOther
		End Select

		' Internal units are inches.
		Dim size As Double = 0.5
		' 12 mm is 12 / 25.4, about 0.4724 in, so a metric master comes out slightly smaller than
		' the 0.5 in one; a coordinate of 0.9375 becomes about 0.443 in.
		If bMetric Then size = 12 / 25.4

		Dim xy(outline.Length - 1) As Double
		For i As Integer = 0 To outline.Length - 1
			xy(i) = outline(i) * size
		Next

		' The master is added to the drawing's own master list, edited through the copy that Open
		' returns, and that copy is closed so the drawing takes the change.
		Dim mst As Visio.Master = visDoc.Masters.Add
		mst.Name = masterName
		' Both names are set so the lookup in NDAD_Master, which tries NameU and then Name, finds
		' the new master either way.
		mst.NameU = masterName
		Dim mstCopy As Visio.Master = mst.Open
		mstCopy.DrawPolyline(xy, 0)
		mstCopy.Close()

		UtilsBuildShape.NewMasterSetup(mst)
		Return mst
	End Function
End Class
