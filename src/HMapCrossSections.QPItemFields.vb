Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class HMapObjects
    Partial Public Class HMapCrossSections

        ''' <summary>Insertion point of the block holding the sections and diagrams.</summary>
        Protected Friend pInsPnt As Point3d

        Partial Public Class QPCrossSectionItem

            ''' <summary>Plot scale of the diagrams as a factor (1 = sizes in drawing units as given).</summary>
            Private Const cQPDiagramPlotScale As Double = 1.0
            ''' <summary>Width of the band title box and text size of the band labels (before the plot scale).</summary>
            Private Const cBandTitleWidth As Double = 20.0
            Private Const cBandTextSize As Double = 2.5
            ''' <summary>Gap between two diagrams side by side: the next one's band title box (cBandTitleWidth) and room for the height labels.</summary>
            Private Const cDistBetweenProfileViews As Double = 35.0
            ''' <summary>Chord height for arcs when the section line is cut with the terrain models.</summary>
            Private Const cTolerance As Double = 0.01

            ''' <summary>Layers of the parts, created on first use (see getLayer_*).</summary>
            Private pLayerID_QPLineOnAlignment As ObjectId = ObjectId.Null
            Private pLayerID_QPDiagramAxis As ObjectId = ObjectId.Null
            Private pLayerID_QPDiagramAxisTics As ObjectId = ObjectId.Null
            Private pLayerID_QPDiagramQpLine As ObjectId = ObjectId.Null

            ''' <summary>The section line drawn on the axis and the base point of this section's diagram (in the block).</summary>
            Private pQPLineObjID As ObjectId = ObjectId.Null
            Private pDiagramBasePnt As Point3d

        End Class
    End Class
End Class
