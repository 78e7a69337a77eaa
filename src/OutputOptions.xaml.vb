Public Class OutputOptions
    ' GAP: Start watermarking: output options, rendering and saving every checked image
End Class
