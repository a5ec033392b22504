namespace Models
{
    public enum OrderMode : int
    {
        INTERACTIVE,
        DOUBLE,
        SINGLE
    }
}
