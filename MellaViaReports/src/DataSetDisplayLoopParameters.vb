Partial Class DataSetDisplayLoopParameters
    Partial Class dtLoopParametersDataTable

    End Class

End Class
