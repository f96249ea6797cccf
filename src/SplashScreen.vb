''' <summary>
''' Tells the user that the application is not registered. OK leads to the registration, Cancel
''' goes on unregistered.
''' </summary>
Public Class SplashScreen
End Class
