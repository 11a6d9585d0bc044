namespace CloudAdminDataAccess.DataObjects
{
    /// <summary>Placeholder: the console imports this namespace; the data objects themselves live in CloudAdminAPI.DataObjects.</summary>
    public static class DataObjectsNamespace
    {
    }
}
