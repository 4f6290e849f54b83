''' <summary>Jobs 18 to 20: graphic objects, their properties and collisions.</summary>
Public Class GraphicObjectTests
    Private Const FontFile As String = "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with no drawables. That is
    ''' why names such as "rect" can be added again in each test without ObjectExistsAlready.
    ''' </summary>
    Public Sub New()
        Globals.Drawables.Clear()
    End Sub

    <Fact>
    Public Sub ObjectsAreAddedFoundGivenImagesAndRemoved()
        ' This is the project's own ImageList. A 30 by 20 image gives the sprite below a width of
        ' 30.
        SquareBasic.ImageList.CreateNew("pic", 30, 20)
        Fonts.AddUserFont("Object Font", FontFile)
        Assert.True(CBool(GraphicObjects.AddSprite("sprite", "pic")))
        Assert.True(CBool(GraphicObjects.AddText("text", "Object Font")))
        Assert.True(CBool(GraphicObjects.AddRectangle("rect", 40, 10)))
        Assert.True(CBool(GraphicObjects.AddCircle("circle", 5)))
        Assert.Equal(30.0, CDbl(GraphicObjects.GetWidth("sprite")))
        Assert.True(CBool(GraphicObjects.Exists("circle")))

        SquareBasic.ImageList.CreateNew("other", 8, 8)
        ' Giving the sprite another image resizes it: the width goes from 30 to the new image's 8.
        Assert.True(CBool(GraphicObjects.SetImage("sprite", "other")))
        Assert.Equal(8.0, CDbl(GraphicObjects.GetWidth("sprite")))
        ' A rectangle accepts an image, but a text object has none to take, so it reports
        ' ObjectTypeInvalid.
        Assert.True(CBool(GraphicObjects.SetImage("rect", "other")))
        AssertFails("ObjectTypeInvalid", Function() GraphicObjects.SetImage("text", "other"))

        ' Once removed, the name is free, so a new circle may be added under it again.
        Assert.True(CBool(GraphicObjects.RemoveObject("circle")))
        Assert.False(CBool(GraphicObjects.Exists("circle")))
        Assert.True(CBool(GraphicObjects.AddCircle("circle", 5)))
        Fonts.RemoveUserFont("Object Font")
    End Sub

    <Fact>
    Public Sub PropertiesAreSetAndReadBack()
        Fonts.AddUserFont("Property Font", FontFile)
        GraphicObjects.AddText("text", "Property Font")
        GraphicObjects.AddRectangle("rect", 40, 10)
        GraphicObjects.AddCircle("circle", 5)

        ' Every value is read back exactly as set. The rotation of 90 and scales of 2 and 3 do not
        ' change what the getters return; width gives 44, not 88.
        GraphicObjects.SetOrginX("rect", 20) : GraphicObjects.SetOrginY("rect", 5)
        GraphicObjects.SetPositionX("rect", 100) : GraphicObjects.SetPositionY("rect", 50)
        GraphicObjects.SetRotation("rect", 90)
        GraphicObjects.SetScaleWidth("rect", 2) : GraphicObjects.SetScaleHeight("rect", 3)
        GraphicObjects.SetWidth("rect", 44) : GraphicObjects.SetHeight("rect", 12.5)
        Assert.Equal({20.0, 5.0, 100.0, 50.0, 90.0, 2.0, 3.0, 44.0, 12.5},
                     {CDbl(GraphicObjects.GetOrginX("rect")), CDbl(GraphicObjects.GetOrginY("rect")),
                      CDbl(GraphicObjects.GetPositionX("rect")), CDbl(GraphicObjects.GetPositionY("rect")),
                      CDbl(GraphicObjects.GetRotation("rect")), CDbl(GraphicObjects.GetScaleWidth("rect")),
                      CDbl(GraphicObjects.GetScaleHeight("rect")), CDbl(GraphicObjects.GetWidth("rect")),
                      CDbl(DirectCast(GraphicObjects.GetHeight("rect"), Primitive))})

        ' Radius 7.5 means a diameter of 15. The range lets the measured width fall a little below
        ' that.
        GraphicObjects.SetRadius("circle", 7.5)
        Assert.Equal(7.5, CDbl(GraphicObjects.GetRadius("circle")))
        Assert.InRange(CDbl(GraphicObjects.GetWidth("circle")), 14.8, 15.0)

        GraphicObjects.SetColor("circle", "Lime", 255)
        GraphicObjects.SetOutlineColor("circle", "Navy", 255)
        Assert.Equal("Lime", CStr(GraphicObjects.GetColor("circle")))
        Assert.Equal("Navy", CStr(GraphicObjects.GetOutlineColor("circle")))

        ' A text object with no string yet measures 0 wide.
        Assert.Equal(0.0, CDbl(GraphicObjects.GetWidth("text")))
        GraphicObjects.SetText("text", "Wide text")
        GraphicObjects.SetCharacterSize("text", 20)
        GraphicObjects.SetColor("text", "Red", 255)
        Assert.Equal("Wide text", CStr(GraphicObjects.GetText("text")))
        Assert.Equal(20.0, CDbl(GraphicObjects.GetCharacterSize("text")))
        Assert.Equal("Red", CStr(GraphicObjects.GetColor("text")))
        Dim width As Double = CDbl(GraphicObjects.GetWidth("text"))
        Assert.True(width > 50)
        ' Here the font is named as a system font, not a user font. The monospaced face must
        ' change the measured width of the same text.
        Assert.True(CBool(DirectCast(GraphicObjects.SetFont("text", "DejaVu Sans Mono"), Primitive)))
        Assert.NotEqual(width, CDbl(GraphicObjects.GetWidth("text")))
        Fonts.RemoveUserFont("Property Font")
    End Sub

    <Fact>
    Public Sub CollisionsFollowTheBounds()
        ' "a" covers x 0 to 10 and y 0 to 10. "b" is a circle of radius 10 moved to x 5, so its
        ' bounds are x 5 to 25 and y 0 to 20, overlapping "a". "c" at x 10 and y 30 lies below
        ' both.
        GraphicObjects.AddRectangle("a", 10, 10)
        GraphicObjects.AddCircle("b", 10)
        GraphicObjects.AddRectangle("c", 10, 10)
        GraphicObjects.SetPositionX("b", 5)
        GraphicObjects.SetPositionX("c", 10)
        GraphicObjects.SetPositionY("c", 30)
        Assert.True(CBool(GraphicObjects.GetCollision("a", "b")))
        Assert.False(CBool(GraphicObjects.GetCollision("a", "c")))
        ' Only "a" touches "b", since "c" starts at y 30, below b's bounds, which end at 20. The
        ' hits array is indexed from 0.
        Dim hits As Primitive = GraphicObjects.GetCollisions("b")
        Assert.Equal(1.0, CDbl(hits.GetItemCount()))
        Assert.Equal("a", CStr(hits(0)))
        ' Sharing only an edge is no collision: "a" ends at x 10 where "c" starts, once level.
        GraphicObjects.SetPositionY("c", 0)
        Assert.False(CBool(GraphicObjects.GetCollision("a", "c")))
    End Sub

    <Fact>
    Public Sub WrongNamesAndKindsAreReported()
        GraphicObjects.AddRectangle("rect", 4, 4)
        ' Each line breaks one rule: a name already taken, a radius on a rectangle, unknown names,
        ' an image that is not loaded and a font that cannot be found.
        AssertFails("ObjectExistsAlready", Function() GraphicObjects.AddCircle("rect", 3))
        AssertFails("ObjectTypeInvalid", Function() GraphicObjects.SetRadius("rect", 3))
        AssertFails("ObjectNotFound", Function() GraphicObjects.GetPositionX("nobody"))
        AssertFails("ObjectNotFound", Function() GraphicObjects.GetCollision("rect", "nobody"))
        AssertFails("ImageNotFound", Function() GraphicObjects.AddSprite("sprite", "no image"))
        AssertFails("ResourceNotFound", Function() GraphicObjects.AddText("text", "No Such Font"))
    End Sub
End Class
