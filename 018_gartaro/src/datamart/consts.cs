namespace gartaro.datamart
{
}
