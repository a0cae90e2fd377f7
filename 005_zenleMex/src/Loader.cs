/*
 * Creates the shared Bluetooth form when load runs; getBtAppForm returns null before that.
 */
namespace zenleMex
{
	public class Loader
	{
		private static BluetoothForm btAppForm;

		public static void load()
		{
			btAppForm = new BluetoothForm();
		}

		public static BluetoothForm getBtAppForm()
		{
            return btAppForm;
        }
	}
}
