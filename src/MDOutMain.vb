' Converts counted geometry records into lines, arcs, circles, ellipses and elliptical arcs,
' written through the shared pDBObj writer. The Create routines read flat arrays of fixed-size
' records and pull an attribute block and points from fixed offsets. They call PutDbAttr just
' before each Put call, so those attributes go with that entity. SC variants scale coordinates by
' a ratio and then shift them by the view origin in viewPos(0) and viewPos(1); An variants write
' coordinates unchanged. Every arc and ellipse writer treats a start equal to its end, to 8
' decimals, as a closed circle or oval.
Imports MD3DOutMAddIn.Utility
Imports SolidWorks.Interop.sldworks

Partial Module MDOutMain

#Region "Public Function"
#Region "Draw Geometry"
	''' <summary>
	''' Coordinates reach putLine exactly as given, with viewScaleRatio not applied, and the result
	''' is whatever putLine returns.
	''' </summary>
	Public Function PutLineAn(sx As Double, sy As Double, ex As Double, ey As Double, viewScaleRatio As Double) As Long

		PutLineAn = pDBObj.putLine(sx, sy, ex, ey)
		Exit Function

	End Function

	Public Function PutLineSC(ByVal sp As Point3, ByVal ep As Point3, ByVal viewPos As Object, ByVal viewScaleRatio As Double) As Long
		' Scaling comes before the view offset, so only the geometry is scaled: with ratio 2, sp.x
		' = 3 and viewPos(0) = 100, the line starts at x = 106. Z is left unchanged.
		sp.x = sp.x * viewScaleRatio
		sp.y = sp.y * viewScaleRatio
		ep.x = ep.x * viewScaleRatio
		ep.y = ep.y * viewScaleRatio
		PutLineSC = pDBObj.putLine(sp.x + viewPos(0), sp.y + viewPos(1), ep.x + viewPos(0), ep.y + viewPos(1))
	End Function

	Public Sub CreateLines(viewPos As Object, viewScaleRatio As Double)
		Dim sketchObj As Sketch = Nothing
		Dim lineCnt As Integer = 0
		Dim scLineCnt As Integer = 0
		Dim scLineObj As Object = Nothing
		Dim planStartPoint3, planEndPoint3 As Point3
		Dim lineObj As Object = Nothing
		Dim iCnt As Integer
		Dim lineAttr As EntAttr

		' GetLineCnt(1) gives the total line count, covering the sketch lines first and then the
		' further lines read below; nothing is drawn when it is below 1.
		lineCnt = GetLineCnt(1)
		If lineCnt < 1 Then Exit Sub
		sketchObj = GetSketchObj()
		If Not IsNothing(sketchObj) Then
			' If no sketch is found, scLineCnt stays 0, so the second loop handles every line.
			scLineCnt = sketchObj.GetLineCount2(1)
			If scLineCnt > 0 Then
				scLineObj = sketchObj.GetLines2(1)
				If Not IsNothing(scLineObj) Then
					' Each line takes 12 slots: an attribute block at offset 0, the start point at
					' 6 and the end point at 9. Sketch lines get the view offset but a ratio of 1,
					' so they are not rescaled.
					For iCnt = 0 To scLineCnt - 1
						lineAttr = GetEntAttr(scLineObj, iCnt * 12)

						planStartPoint3 = GetPoints(scLineObj, iCnt * 12 + 6)
						planEndPoint3 = GetPoints(scLineObj, iCnt * 12 + 9)
						PutDbAttr(lineAttr)
						PutLineSC(planStartPoint3, planEndPoint3, viewPos, 1)

					Next
					scLineObj = Nothing
				End If
			End If
			sketchObj = Nothing
		End If

		' Only indices from scLineCnt onward are read from the second array, with the same 12-slot
		' stride as if the sketch lines came first. With 5 lines and 3 sketch lines, the records
		' at slots 36 and 48 are drawn, unscaled and with no view offset.
		If lineCnt > scLineCnt Then
			lineObj = GetLineObj(1)
			If Not IsNothing(lineObj) Then
				For iCnt = scLineCnt To lineCnt - 1
					lineAttr = GetEntAttr(lineObj, iCnt * 12)

					planStartPoint3 = GetPoints(lineObj, iCnt * 12 + 6)
					planEndPoint3 = GetPoints(lineObj, iCnt * 12 + 9)
					PutDbAttr(lineAttr)
					PutLineAn(planStartPoint3.x, planStartPoint3.y, planEndPoint3.x, planEndPoint3.y,
							  viewScaleRatio)
				Next
				lineObj = Nothing
			End If
		End If

	End Sub

	Public Function PutArcSC(ByVal sp As Point3, ByVal ep As Point3, ByVal cp As Point3, ByVal cirRad As Double,
							 ByVal cwFlag As Boolean, ByVal viewPos As Object, ByVal viewScaleRatio As Double) As Long
		' The -1 is replaced in both branches by the writer's result.
		PutArcSC = -1
		cp.x = cp.x * viewScaleRatio
		cp.y = cp.y * viewScaleRatio
		sp.x = sp.x * viewScaleRatio
		sp.y = sp.y * viewScaleRatio
		ep.x = ep.x * viewScaleRatio
		ep.y = ep.y * viewScaleRatio
		' The radius is scaled along with the points, so it still matches the distance from the
		' scaled centre to the scaled ends.
		cirRad *= viewScaleRatio
		' Rounding to 8 decimals lets tiny floating-point differences count as equal ends, giving
		' a full circle rather than a zero-length arc.
		If (Math.Round(sp.x, 8) = Math.Round(ep.x, 8)) And (Math.Round(sp.y, 8) = Math.Round(ep.y, 8)) Then
			PutArcSC = pDBObj.putCircle(cp.x + viewPos(0), cp.y + viewPos(1), cirRad)
		Else
			PutArcSC = pDBObj.putArc(cp.x + viewPos(0), cp.y + viewPos(1),
									 sp.x + viewPos(0), sp.y + viewPos(1),
									 ep.x + viewPos(0), ep.y + viewPos(1), cirRad, cwFlag)
		End If
	End Function

	Public Function PutArcAn(ByVal sp As Point3, ByVal ep As Point3, ByVal cp As Point3, ByVal cirRad As Double,
							 ByVal cwFlag As Boolean, ByVal viewScaleRatio As Double) As Long
		' Annotation arcs come already in sheet millimetres, so they are written as given, with no
		' view offset or scaling. As in PutArcSC, a start and end that match to 8 decimals give a
		' full circle.
		If (Math.Round(sp.x, 8) = Math.Round(ep.x, 8)) And (Math.Round(sp.y, 8) = Math.Round(ep.y, 8)) Then
			PutArcAn = pDBObj.putCircle(cp.x, cp.y, cirRad)
		Else
			PutArcAn = pDBObj.putArc(cp.x, cp.y, sp.x, sp.y, ep.x, ep.y, cirRad, cwFlag)
		End If
	End Function


	Public Sub CreateArcs(viewPos As Object, viewScaleRatio As Double)
		Dim lpCnt As Integer = 0
		Dim arcObj As Object = Nothing
		Dim arcAttr As EntAttr
		Dim startPoint3, endPoint3, centerPoint3 As Point3
		Dim cirRad As Double
		Dim cwFlag As Boolean
		Dim iCnt As Integer
		Dim inFlag As Integer

		lpCnt = GetArcCnt()
		If lpCnt < 1 Then Exit Sub

		arcObj = GetArcObj()
		If Not IsNothing(arcObj) Then
			' Each arc takes 16 slots: attributes at 0, start at 6, end at 9, centre at 12 and a
			' direction flag at 15.
			For iCnt = 0 To lpCnt - 1
				arcAttr = GetEntAttr(arcObj, iCnt * 16)
				startPoint3 = GetPoints(arcObj, iCnt * 16 + 6)
				endPoint3 = GetPoints(arcObj, iCnt * 16 + 9)
				centerPoint3 = GetPoints(arcObj, iCnt * 16 + 12)
				inFlag = arcObj(iCnt * 16 + 15)
				' The radius is the planar distance from centre to start, so a start of (3,4) with
				' a centre of (0,0) gives 5; the end point is not used for it.
				cirRad = Math.Sqrt((startPoint3.x - centerPoint3.x) ^ 2 + (startPoint3.y - centerPoint3.y) ^ 2)
				' Any flag of zero or more sets cwFlag to True; only negative values give False.
				cwFlag = IIf(inFlag < 0, False, True)
				PutDbAttr(arcAttr)
				' Ratio 1 means arcs are offset by the view position but not rescaled.
				PutArcSC(startPoint3, endPoint3, centerPoint3, cirRad, cwFlag, viewPos, 1)
			Next
			arcObj = Nothing
		End If
		arcAttr = Nothing
		startPoint3 = Nothing
		endPoint3 = Nothing
		centerPoint3 = Nothing
	End Sub

	Public Function PutEllipsesAn(sp As Point3, ep As Point3, cp As Point3,
								  mRad As Double, nRad As Double, rotAng As Double, cwFlag As Boolean,
								  viewScaleRatio As Double) As Long
		' These three-element arrays hold x and y only; the third element stays 0 because z is
		' never set.
		Dim cpt(2) As Double
		Dim spt(2) As Double
		Dim ept(2) As Double

		PutEllipsesAn = -1

		cpt(0) = cp.x
		cpt(1) = cp.y
		spt(0) = sp.x
		spt(1) = sp.y
		ept(0) = ep.x
		ept(1) = ep.y

		If (Math.Round(sp.x, 8) = Math.Round(ep.x, 8)) And (Math.Round(sp.y, 8) = Math.Round(ep.y, 8)) Then
			'full ellipses
			PutEllipsesAn = pDBObj.putOval(cpt, mRad, nRad, rotAng)
		Else
			PutEllipsesAn = pDBObj.putEarc(cpt, spt, ept, mRad, nRad, rotAng, cwFlag)
		End If

	End Function

	Public Function PutEllipses(sp As Point3, ep As Point3, cp As Point3, mRad As Double, nRad As Double,
								rotAng As Double, cwFlag As Boolean, ByVal viewPos As Object,
								viewScaleRatio As Double) As Long
		Dim cpt(2) As Double
		Dim spt(2) As Double
		Dim ept(2) As Double

		PutEllipses = -1

		' The offset goes into the arrays only. The closed test below compares the raw points,
		' which gives the same answer because both ends get the same shift.
		cpt(0) = cp.x + viewPos(0)
		cpt(1) = cp.y + viewPos(1)
		spt(0) = sp.x + viewPos(0)
		spt(1) = sp.y + viewPos(1)
		ept(0) = ep.x + viewPos(0)
		ept(1) = ep.y + viewPos(1)

		If (Math.Round(sp.x, 8) = Math.Round(ep.x, 8)) And (Math.Round(sp.y, 8) = Math.Round(ep.y, 8)) Then
			'full ellipses
			PutEllipses = pDBObj.putOval(cpt, mRad, nRad, rotAng)
		Else
			PutEllipses = pDBObj.putEarc(cpt, spt, ept, mRad, nRad, rotAng, cwFlag)
		End If

	End Function

	Public Function PutEllipsesSC(ByVal sp As Point3, ByVal ep As Point3, ByVal cp As Point3, ByVal mRad As Double,
								  ByVal nRad As Double, ByVal rotAng As Double, ByVal cwFlag As Boolean,
								  ByVal viewPos As Object, ByVal viewScaleRatio As Double) As Long
		cp.x = cp.x * viewScaleRatio
		cp.y = cp.y * viewScaleRatio
		sp.x = sp.x * viewScaleRatio
		sp.y = sp.y * viewScaleRatio
		ep.x = ep.x * viewScaleRatio
		ep.y = ep.y * viewScaleRatio
		' Both radii scale with the points, while rotAng is an angle and needs no change under a
		' uniform ratio. PutEllipses then adds the view offset without scaling again.
		mRad *= viewScaleRatio
		nRad *= viewScaleRatio
		PutEllipsesSC = PutEllipses(sp, ep, cp, mRad, nRad, rotAng, cwFlag, viewPos, viewScaleRatio)
	End Function


	Public Sub CreateEllipses(viewPos As Object, viewScaleRatio As Double)
		Dim lpCnt As Integer = 0
		Dim ellipseObj As Object = Nothing
		Dim ellipseAttr As EntAttr
		Dim startPoint3, endPoint3, centerPoint3, refPoint, sdPoint3 As Point3
		Dim mRad, nRad, rotAng As Double
		Dim cwFlag As Boolean
		Dim iCnt As Integer
		Dim inFlag As Integer


		lpCnt = GetEllipseCnt()
		If lpCnt < 1 Then Exit Sub

		ellipseObj = GetEllipseObj()
		If Not IsNothing(ellipseObj) Then
			' Each ellipse takes 22 slots: attributes at 0, start at 6, end at 9, centre at 12,
			' refPoint at 15, sdPoint3 at 18 and a direction flag at 21.
			For iCnt = 0 To lpCnt - 1
				ellipseAttr = GetEntAttr(ellipseObj, iCnt * 22)
				startPoint3 = GetPoints(ellipseObj, iCnt * 22 + 6)
				endPoint3 = GetPoints(ellipseObj, iCnt * 22 + 9)
				centerPoint3 = GetPoints(ellipseObj, iCnt * 22 + 12)
				refPoint = GetPoints(ellipseObj, iCnt * 22 + 15)
				sdPoint3 = GetPoints(ellipseObj, iCnt * 22 + 18)

				inFlag = ellipseObj(iCnt * 22 + 21)
				' mRad and nRad are the distances from the centre to refPoint and to sdPoint3.
				' rotAng is the direction of refPoint from the centre in degrees, so a centre of
				' (0,0) and refPoint of (0,2) give mRad 2 and rotAng 90.
				mRad = Math.Sqrt((refPoint.x - centerPoint3.x) ^ 2 + (refPoint.y - centerPoint3.y) ^ 2)
				nRad = Math.Sqrt((sdPoint3.x - centerPoint3.x) ^ 2 + (sdPoint3.y - centerPoint3.y) ^ 2)
				rotAng = Math.Atan2((refPoint.y - centerPoint3.y), (refPoint.x - centerPoint3.x)) * 180 / Math.PI
				cwFlag = IIf(inFlag < 0, False, True)
				PutDbAttr(ellipseAttr)
				' As with arcs, ellipses get the view offset with ratio 1 and are not rescaled.
				PutEllipsesSC(startPoint3, endPoint3, centerPoint3, mRad, nRad, rotAng, cwFlag, viewPos, 1)
			Next
			ellipseObj = Nothing
		End If
		ellipseAttr = Nothing
		startPoint3 = Nothing
		endPoint3 = Nothing
		centerPoint3 = Nothing
		refPoint = Nothing
		sdPoint3 = Nothing
		ellipseObj = Nothing
	End Sub

#End Region


#End Region

End Module
