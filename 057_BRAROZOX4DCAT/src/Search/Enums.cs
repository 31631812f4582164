namespace BRAROZO.X4D.CAT.Search
{
}
