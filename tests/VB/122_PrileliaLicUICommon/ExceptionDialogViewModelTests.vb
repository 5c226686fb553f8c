Imports Prilelia.Lic.UI.Common.Models
Imports Xunit

Namespace LicUICommon

    Public Class ExceptionDialogViewModelTests

        ''' <summary>
        ''' An outer exception with an inner one and one Data entry, so the tree has a Message, a
        ''' Data and an InnerException row.
        ''' </summary>
        Private Shared Function Thrown() As Exception
            Dim inner As New InvalidOperationException("Licence file is damaged")
            Dim outer As New ApplicationException("Activation failed", inner)
            outer.Data.Add("id", 5)
            Return outer
        End Function

        <Fact>
        Public Sub ExceptionIsShownWithItsPropertiesAndInnerExceptionsAsATree()
            ' The second argument becomes the heading; the description comes from the exception's
            ' own message.
            Dim vm As New ExceptionDialogViewModel(Thrown(), "The licence could not be registered")

            Assert.Equal("The licence could not be registered", vm.ErrorHeading)
            Assert.Equal("Activation failed", vm.ErrorDescription)
            Dim message = vm.ExceptionList.Single(Function(l) l.Name = "Message")
            Assert.Equal("Activation failed", message.Description)
            Dim data = vm.ExceptionList.Single(Function(l) l.Name = "Data")
            ' {0,-20} left-aligns the quoted key in 20 characters: "'id'" is 4 characters plus 16
            ' spaces, then six spaces, "Value: 5" and a newline.
            Assert.Equal(String.Format("Key: {0,-20}      Value: 5", "'id'") & Environment.NewLine, data.Description)
            Dim inner = vm.ExceptionList.Single(Function(l) l.Name = "InnerException")
            Assert.Equal("Licence file is damaged", inner.InnerException.Single(Function(l) l.Name = "Message").Description)
            ' The inner exception has no inner exception of its own, so its branch ends without
            ' that row.
            Assert.DoesNotContain(inner.InnerException, Function(l) l.Name = "InnerException")
        End Sub

        <Fact>
        Public Sub DetailToggleResizesTheDialogAndShowsTheTree()
            Dim vm As New ExceptionDialogViewModel(Thrown(), "Error")
            Dim raised As New List(Of String)
            AddHandler vm.PropertyChanged, Sub(s, e) raised.Add(e.PropertyName)
            Assert.Equal("Show Detail", vm.ShowDetailContent)
            ' Collapsed the dialog is 210 high with the tree hidden.
            Assert.Equal(210.0, vm.UserControlHeight)
            Assert.False(vm.ExceptionControlIsVisible)

            ' Each Execute toggles the detail; this first one opens it to 530 and relabels the
            ' button.
            vm.ShowDetailCommand.Execute(Nothing)

            Assert.True(vm.ShowDetail)
            Assert.Equal("Hide Detail", vm.ShowDetailContent)
            Assert.Equal(530.0, vm.UserControlHeight)
            Assert.True(vm.ExceptionControlIsVisible)
            Assert.Contains("ShowDetailContent", raised)

            ' A second Execute collapses it back to 210.
            vm.ShowDetailCommand.Execute(Nothing)
            Assert.Equal(210.0, vm.UserControlHeight)
            Assert.False(vm.ExceptionControlIsVisible)
        End Sub

    End Class

End Namespace
