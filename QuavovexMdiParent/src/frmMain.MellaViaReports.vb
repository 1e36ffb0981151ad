Imports DbSetup

' Join with 010's report tool, which reads a batch's recipe from its Recipe row and shows
' "Recipe Deleted" when the row's description says so.
Partial Public Class frmMain
    Private Const RecipeDeleted As String = "Recipe Deleted"

    ' A recipe used in a batch keeps its row, marked deleted, so the batch's report still finds it.
    Private Function DeleteRecipeRow(ByVal oRecipe As Recipe) As SqlInformation
        If Not oRecipe.UsedInBatch Then Return moDB.DeleteDb(oRecipe, RecipeDB, "Recipe")
        oRecipe.Description = RecipeDeleted
        Return moDB.UpdateDb(oRecipe, RecipeDB, "Recipe")
    End Function

    ' The recipes that are not deleted.
    Private Function LiveRecipes() As ArrayList
        Dim arl As New ArrayList
        moDB.GetDb(arl, RecipeDB, "Recipe")
        Return New ArrayList(arl.Cast(Of Recipe).Where(Function(r) r.Description <> RecipeDeleted).ToArray)
    End Function
End Class
