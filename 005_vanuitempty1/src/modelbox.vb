' Attaches to a running FEMAP session, reads its internal geometry scale factor and sets the
' allowed coordinate box to 500 times that factor. It prints an explanation of the scale factor to
' the FEMAP message window. It then fetches the model's minimum and maximum extent on each axis
' and reports any bound whose absolute value exceeds the limit as an error. One outside flag
' carries the result of the six checks to a final inside or outside verdict.
Imports System.Math
Module modelbox
    Sub main()
        ' These constants are passed as the first argument of feAppMessage to choose how each
        ' message line is shown.
        Const feAppInfo As Integer = 1
        Const feAppTitle As Integer = 2
        Const feAppError As Integer = 3
        Dim app As Object ' Make a variable for fempa
        Dim issue As Integer ' this holds the return code of the message calls
        Dim needbox As Boolean
        ' i is never assigned, so it keeps its default of 0 and the minimum-bound checks below
        ' read element 0.
        Dim i As Integer

        ' With the path argument omitted, GetObject binds to an already running instance and
        ' raises an error if none exists; because app is Object, every member call below is late
        ' bound.
        app = GetObject(, "femap.model") ' this is how we connect to fempat.
        needbox = app.Info_ModelNeedBox ' this is how to access the data inside the model.
        Dim scalefactor As Object
        scalefactor = app.Info_GeometryScale
        Dim maxsize As Double
        ' For example, a scale factor of 10 gives a box of +/- 5000, while a factor of 1 keeps the
        ' native +/- 500.
        maxsize = 500 * scalefactor
        issue = app.feAppMessage(feAppInfo, "")
        issue = app.feAppMessage(feAppInfo, "The Internal Geometry Scale Factor is used to reduce the size of the part in the FEMAP database.")
        issue = app.feAppMessage(feAppInfo, "The internal engine of Parasolid requires that all positions are in a box of +/- 500.")
        issue = app.feAppMessage(feAppInfo, "If you have entities outside of this box, Parasolid cannot perform operations on them.")
        issue = app.feAppMessage(feAppInfo, "By using an internal scale factor, FEMAP can scale the part internally to prevent the part from extending beyond this box.")
        issue = app.feAppMessage(feAppInfo, "You will not see changes in the dimensions of the part since FEMAP will do all scaling internally.")
        issue = app.feAppMessage(feAppInfo, "The Geometry scale factor allows the input of very large dimensions for the model, without exceeding the limits of the Parasolid geometry engine.")
        issue = app.feAppMessage(feAppInfo, "This is a startup preference; therefore, you must save the preference and exit FEMAP for it to take effect.")
        issue = app.feAppMessage(feAppInfo, "")
        issue = app.feAppMessage(feAppInfo, "Geometry Scale factor: " & scalefactor)
        issue = app.feAppMessage(feAppInfo, "The maximum allowable value of the coordinate is the geometry scale mulitplied by 500. ")
        issue = app.feAppMessage(feAppTitle, "So with a Geometry scale of " & scalefactor & " the model must be in a box of +/-   " & maxsize)
        Dim xss(1) As Double
        Dim yss(1) As Double
        Dim zss(1) As Double
        Dim outside As Boolean

        ' Stays False unless a bound fails, and one failure is enough to mark the whole model
        ' outside.
        outside = False

        ' Index 0 of each model size call is the minimum and index 1 the maximum, matching the
        ' message text; with maxsize 500, a minimum of -600 gives Abs 600 > 500 and is reported as
        ' an error.
        xss(0) = app.Info_ModelSizeX(0)
        If Abs(xss(i)) > maxsize Then
            issue = app.feAppMessage(feAppError, "Minimum x coordinate:  " & xss(0))
            outside = True
        Else
            issue = app.feAppMessage(feAppInfo, "Minimum x coordinate:  " & xss(0))
        End If
        xss(1) = app.Info_ModelSizeX(1)
        If Abs(xss(1)) > maxsize Then
            issue = app.feAppMessage(feAppError, "Maximum x coordinate:  " & xss(1))
            outside = True
        Else
            issue = app.feAppMessage(feAppInfo, "Maximum x coordinate:  " & xss(1))
        End If
        yss(0) = app.Info_ModelSizeY(0)
        If Abs(yss(i)) > maxsize Then
            issue = app.feAppMessage(feAppError, "Minimum y coordinate:  " & yss(0))
            outside = True
        Else
            issue = app.feAppMessage(feAppInfo, "Minimum y coordinate:  " & yss(0))
        End If
        yss(1) = app.Info_ModelSizeY(1)
        If Abs(yss(1)) > maxsize Then
            issue = app.feAppMessage(feAppError, "Maximum y coordinate:  " & yss(1))
            outside = True
        Else
            issue = app.feAppMessage(feAppInfo, "Maximum y coordinate:  " & yss(1))
        End If
        zss(0) = app.Info_ModelSizeZ(0)
        If Abs(zss(i)) > maxsize Then
            issue = app.feAppMessage(feAppError, "Minimum z coordinate:  " & zss(0))
            outside = True
        Else
            issue = app.feAppMessage(feAppInfo, "Minimum z coordinate:  " & zss(0))
        End If
        zss(1) = app.Info_ModelSizeZ(1)
        If Abs(zss(1)) > maxsize Then
            issue = app.feAppMessage(feAppError, "Maximum z coordinate:  " & zss(1))
            outside = True
        Else
            issue = app.feAppMessage(feAppInfo, "Maximum z coordinate:  " & zss(1))
        End If
        ' The summary depends only on the flag, so it reflects all six bounds together.
        If outside Then
            issue = app.feAppMessage(feAppError, "The model is outside +/- " & maxsize & " borders!!!")
        Else
            issue = app.feAppMessage(feAppInfo, "The model is inside +/- " & maxsize & " borders.")
        End If
        issue = app.feAppMessage(feAppInfo, "This check includes the dimensions of the workplane.")
    End Sub
End Module
