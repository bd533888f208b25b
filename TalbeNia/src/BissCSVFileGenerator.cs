/*
 * Declares an empty controller class whose only member is a constructor that does nothing.
 */
using System.Windows.Forms;

namespace TalbeNia.Controller
{
    class BissCSVFileGenerator
    {
        public BissCSVFileGenerator()
        {

        }
    }
}
