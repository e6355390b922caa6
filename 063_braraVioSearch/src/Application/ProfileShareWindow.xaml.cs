/*
 * Window for choosing which database users and groups a profile is shared with. ShareContext
 * builds a tick list for each kind, preset from the profile's current shares. Its SaveCommand
 * sends only the differences to the main view model and then replaces the profile's share lists.
 */
using System.Linq;
using System.Windows;
using braraVio.Search.Config;

namespace braraVio.Search.Application
{
    /// <summary>
    /// Interaction logic for ProfileShareWindow.xaml
    /// </summary>
    public partial class ProfileShareWindow : Window
    {
        public ProfileShareWindow(object context, Profile profile)
        {
            InitializeComponent();
            // The context must be a MainViewModel. Any other object becomes null, and
            // ShareContext's constructor then fails on its first call.
            this.DataContext = new ShareContext(context as MainViewModel, profile);
        }
    }

    class ShareContext
    {
        private readonly Profile _profile;
        private readonly MainViewModel _mainContext;

        /// <summary>
        /// Only names returned by the database appear here; a profile share naming anyone else is
        /// not listed.
        /// </summary>
        public System.Collections.Generic.List<Item> Users { get; set; } = new System.Collections.Generic.List<Item>();
        
        public System.Collections.Generic.List<Item> Groups { get; set; } = new System.Collections.Generic.List<Item>();
        
        public ShareContext(MainViewModel context, Profile profile)
        {
            _profile   = profile;
            _mainContext = context;
            
            context.LoadDatabaseUser().ForEach(x => Users.Add(new Item()
            {
                Name = x,
                Share = profile.Shares.Users.Contains(x)
            }));
            context.LoadDatabaseGroups().ForEach(x => Groups.Add(new Item()
            {
                Name = x,
                Share = profile.Shares.Groups.Contains(x)
            }));
            
            SaveCommand = new RelayCommand(e =>
            {
                // Additions are ticked names not yet shared, and removals are unticked names still
                // shared; unchanged entries are sent nowhere. These queries are deferred and read
                // _profile.Shares when enumerated, so the share lists are replaced only after the
                // four calls.
                var addUserNames = Users.Where(x => x.Share == true).Where(x => _profile.Shares.Users.Contains(x.Name) == false).Select(x => x.Name);
                var addGroupNames = Groups.Where(x => x.Share == true).Where(x => _profile.Shares.Groups.Contains(x.Name) == false).Select(x => x.Name);
                var removeUserNames = Users.Where(x => x.Share == false).Where(x => _profile.Shares.Users.Contains(x.Name) == true).Select(x => x.Name);
                var removeGroupNames = Groups.Where(x => x.Share == false).Where(x => _profile.Shares.Groups.Contains(x.Name) == true).Select(x => x.Name);
                
                _mainContext.AddUserShareToProfile(profile, addUserNames);
                _mainContext.AddGroupShareToProfile(profile, addGroupNames);
                _mainContext.RemoveUserShareFromProfile(profile, removeUserNames);
                _mainContext.RemoveGroupShareFromProfile(profile,removeGroupNames);
                
                // Rebuilt from ticked items only, so a former share whose name was missing from
                // the database lists is dropped here as well.
                _profile.Shares.Users = Users.Where(x => x.Share == true).Select(x => x.Name).ToList();
                _profile.Shares.Groups = Groups.Where (x => x.Share == true).Select(x => x.Name).ToList();
                
            }, e =>
            {
                return true;
            });
        }

        public System.Windows.Input.ICommand SaveCommand { get; private set; }
    }

    public class Item
    {
        public string Name { get; set; }
        public bool Share { get; set; }
    }
}
