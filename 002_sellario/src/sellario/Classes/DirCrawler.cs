/*
 * Declares an empty internal class with no members or behaviour.
 */
namespace sellario.Classes
{
    class DirCrawler
    {

    }
}
