''' <summary>
''' Shows a progress window while a BaseGenerator runs by subscribing to the generator's events in
''' the constructor. The init event creates and shows a FormProgressBar sized by e.Count, each step
''' event advances it, and the finish event closes it and clears the field. The step and finish
''' handlers do nothing when no form exists. A parameter-not-found event shows a warning over the
''' application's main form.
''' </summary>
Public Class GenerationProgressHandler
    Private m_Form As FormProgressBar
    Private m_Generator As BaseGenerator

    Public Sub New(ByVal Generator As BaseGenerator)
        m_Form = Nothing
        m_Generator = Generator
        AddHandler Generator.DocumentGeneratorInit, AddressOf Me.DocumentGeneratorInit
        AddHandler Generator.DocumentGeneratorStep, AddressOf Me.DocumentGeneratorStep
        AddHandler Generator.DocumentGeneratorFinish, AddressOf Me.DocumentGeneratorFinish
        AddHandler Generator.ParameterNotFound, AddressOf Me.PatameterNotFind
    End Sub

    Private Sub DocumentGeneratorInit(ByVal sender As Object, ByVal e As DocumentGeneratorInitEventArgs)
        m_Form = New FormProgressBar(e.Count)
        m_Form.Show()
        m_Form.ProgressBar.Value = 0
    End Sub

    Private Sub DocumentGeneratorStep(ByVal sender As Object, ByVal e As EventArgs)
        If Not (m_Form Is Nothing) Then
            m_Form.MakeStep()
        End If
    End Sub

    Private Sub DocumentGeneratorFinish(ByVal sender As Object, ByVal e As EventArgs)
        If Not (m_Form Is Nothing) Then
            m_Form.Close()
        End If
        m_Form = Nothing
    End Sub

    Private Sub PatameterNotFind(ByVal sender As Object, ByVal e As ParameterNotFoundEventArgs)
        Common.Alert.Warning(Common.GAppContext.Instance.MainForm, "Parameter " & e.Name & " not found")
    End Sub

End Class
