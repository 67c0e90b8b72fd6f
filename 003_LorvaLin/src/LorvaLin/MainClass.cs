/*
 * Entry point: hands the command-line arguments to a new Updater's init.
 */
namespace LorvaLin
{
    class MainClass
    {

        static void Main(string[] args)
        {
			Updater updater = new Updater();
			
			updater.init(args);
		}
    }
}
