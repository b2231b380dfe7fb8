Public Class CourseIdTests

    ''' <summary>
    ''' Kurs-IDs aus der Teilnehmer-INI (Klasse A, Gruppe 07, Partner 1, Kurs Hubwagen44, UseClass=Y):
    ''' lang und kurz, mit und ohne Klasse, Gruppen-ID, Betreuer-ID und die Gültigkeit einer ID.
    ''' </summary>
    <Fact>
    Public Sub CourseIdsAreBuiltAndChecked()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()

            Assert.Equal("A:07:1:Hubwagen44", oAlterel.CourseID())
            Assert.Equal("07:2:Hubwagen44", oAlterel.CourseID("", "", "2", "", "false"))
            Assert.Equal("A071", oAlterel.ShortCourseID())
            Assert.Equal("B082", oAlterel.CourseID2ShortCourseID("B:08:2:Hubwagen44"))
            Assert.Equal("082", oAlterel.CourseID2ShortCourseID("08:2:Hubwagen44", "false"))
            Assert.Equal("A:07:Hubwagen44", oAlterel.CourseGroupID())
            Assert.Equal("07:Hubwagen44", oAlterel.CourseGroupID("", "", "", "false"))
            Assert.Equal("mbetreuerhubwagen44", oAlterel.TutorAdminID("MBetreuer", "Hubwagen44"))

            Assert.True(oAlterel.isValidCourseID())
            Assert.True(oAlterel.isValidCourseID("07:1:Hubwagen44", "false"))
            Assert.False(oAlterel.isValidCourseID("A:07::Hubwagen44"))
            Assert.False(oAlterel.isValidCourseID("07:1:Hubwagen44"))
            oAlterel.sPartner = ""
            Assert.False(oAlterel.isValidCourseID())
        End Using
    End Sub

End Class
