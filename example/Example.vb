''' <summary>
''' A game window with a rectangle, a circle and a sprite drawn from an image made in memory,
''' shown until the window is closed.
''' </summary>
Module Example
    Sub Main()
        GameWindow.Create("SquareBasic example", 400, 300, "False")
        GameWindow.BackgroundColor = "CornflowerBlue"
        GameWindow.MaximumFramerate = 60

        ' Each object is named when it is added, and every later call reaches it by that same
        ' string, so "Box", "Ball" and "Smiley" must match their Draw calls below.
        GraphicObjects.AddRectangle("Box", 140, 90)
        GraphicObjects.SetColor("Box", "Orange", 255)
        GraphicObjects.SetPositionX("Box", 30)
        GraphicObjects.SetPositionY("Box", 40)

        GraphicObjects.AddCircle("Ball", 50)
        GraphicObjects.SetColor("Ball", "Crimson", 255)
        GraphicObjects.SetPositionX("Ball", 230)
        GraphicObjects.SetPositionY("Ball", 30)

        ImageList.CreateNew("Face", 80, 80)
        Imaging.DrawSolidEllipse("Face", 0, 0, 80, 80, "Yellow", 255)
        Imaging.DrawSolidRectangle("Face", 22, 22, 10, 10, "Black", 255)
        Imaging.DrawSolidRectangle("Face", 48, 22, 10, 10, "Black", 255)
        Imaging.DrawLine("Face", 20, 56, 60, 56, "Black", 255)
        ' The sprite refers to the image by the name "Face" that ImageList.CreateNew gave it, and
        ' it is added only after the four drawing calls on that image.
        GraphicObjects.AddSprite("Smiley", "Face")
        GraphicObjects.SetPositionX("Smiley", 160)
        GraphicObjects.SetPositionY("Smiley", 180)

        ' The three Draw calls sit between Clear and Display on every pass, and the loop ends only
        ' once IsOpen reads false.
        While GameWindow.IsOpen
            GameWindow.HandleEvents()
            GameWindow.Clear()
            GameWindow.Draw("Box")
            GameWindow.Draw("Ball")
            GameWindow.Draw("Smiley")
            GameWindow.Display()
        End While
    End Sub
End Module
