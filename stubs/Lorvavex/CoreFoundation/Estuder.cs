// Stand-in for the maker's framework: the suite's menu (options that start programs) and its ribbon pages, groups and items.
using System.Collections.Generic;
using System.Data;
using System.Linq;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
{
    /// <summary>The suite's menu tree (table dbMENU): items that group, and options that start a program.</summary>
    public class CLS_MENU
    {
        private static int Find(int parentId, string caption, string programCode) =>
            Db.Int(Db.Scalar(null, "SELECT ID FROM dbMENU WHERE PARENT_ID = @p0 AND CAPTION = @p1 AND PROGRAMA = @p2", parentId, caption, programCode));

        /// <summary>The item with that caption under the parent, created when missing; returns its Id.</summary>
        public int CreateMenuItem(int parentId, string caption, string description, string programCode)
        {
            int id = Find(parentId, caption, programCode);
            if (id > 0) return id;
            id = Db.NextId(null, "dbMENU", "ID");
            Db.Exec(null, "INSERT INTO dbMENU (ID, PARENT_ID, CAPTION, DESCRIPCION, PROGRAMA, TIPO) VALUES (@p0, @p1, @p2, @p3, @p4, 'MENU')", id, parentId, caption, description, programCode);
            return id;
        }

        /// <summary>The option with that caption under the parent, written with its kind, executable and arguments; returns its Id.</summary>
        public int CreateMenuOption(int parentId, string caption, string description, string kind, string executable, string arguments, object icon,
            string shortcut, string programCode, string help)
        {
            int id = Find(parentId, caption, programCode);
            if (id == 0)
            {
                id = Db.NextId(null, "dbMENU", "ID");
                Db.Exec(null, "INSERT INTO dbMENU (ID, PARENT_ID, CAPTION, PROGRAMA) VALUES (@p0, @p1, @p2, @p3)", id, parentId, caption, programCode);
            }
            Db.Exec(null, "UPDATE dbMENU SET DESCRIPCION = @p0, TIPO = @p1, EJECUTABLE = @p2, PARAMETROS = @p3 WHERE ID = @p4", description, kind, executable, arguments, id);
            return id;
        }
    }

    /// <summary>The suite's ribbon: pages, their groups, and the groups' items, each a menu option.</summary>
    public class CLS_RibbonConfiguration
    {
        public int RibbonAddPage(string caption, string programCode)
        {
            int id = Db.Int(Db.Scalar(null, "SELECT ID FROM dbRIBBON_PAGINAS WHERE CAPTION = @p0", caption));
            if (id > 0) return id;
            id = Db.NextId(null, "dbRIBBON_PAGINAS", "ID");
            Db.Exec(null, "INSERT INTO dbRIBBON_PAGINAS (ID, CAPTION, PROGRAMA) VALUES (@p0, @p1, @p2)", id, caption, programCode);
            return id;
        }

        /// <summary>Marks the page's groups as the program's.</summary>
        public void RibbonFixGroupProgramCode(int pageId, string programCode) =>
            Db.Exec(null, "UPDATE dbRIBBON_GRUPOS SET PROGRAMA = @p0 WHERE PAGINA_ID = @p1", programCode, pageId);

        public int RibbonAddGroup(int pageId, int position, string caption, string programCode)
        {
            int id = Db.Int(Db.Scalar(null, "SELECT ID FROM dbRIBBON_GRUPOS WHERE PAGINA_ID = @p0 AND CAPTION = @p1", pageId, caption));
            if (id == 0)
            {
                id = Db.NextId(null, "dbRIBBON_GRUPOS", "ID");
                Db.Exec(null, "INSERT INTO dbRIBBON_GRUPOS (ID, PAGINA_ID, CAPTION) VALUES (@p0, @p1, @p2)", id, pageId, caption);
            }
            Db.Exec(null, "UPDATE dbRIBBON_GRUPOS SET POSICION = @p0, PROGRAMA = @p1 WHERE ID = @p2", position, programCode, id);
            return id;
        }

        /// <summary>Adds to the group the program's menu options of those captions that it lacks; a caption with no option adds nothing.</summary>
        public void RibbonAddItems(int groupId, List<string> captions, string programCode)
        {
            foreach (string caption in captions)
            {
                int option = Db.Int(Db.Scalar(null, "SELECT ID FROM dbMENU WHERE CAPTION = @p0 AND PROGRAMA = @p1 AND TIPO <> 'MENU'", caption, programCode));
                if (option == 0 || Db.Int(Db.Scalar(null, "SELECT COUNT(*) FROM dbRIBBON_ITEMS WHERE GRUPO_ID = @p0 AND MENU_ID = @p1", groupId, option)) > 0) continue;
                Db.Exec(null, "INSERT INTO dbRIBBON_ITEMS (ID, GRUPO_ID, MENU_ID, CAPTION, PROGRAMA) VALUES (@p0, @p1, @p2, @p3, @p4)",
                    Db.NextId(null, "dbRIBBON_ITEMS", "ID"), groupId, option, caption, programCode);
            }
        }

        public void RibbonRemoveEmptyGroups(int pageId) =>
            Db.Exec(null, "DELETE FROM dbRIBBON_GRUPOS WHERE PAGINA_ID = @p0 AND ID NOT IN (SELECT GRUPO_ID FROM dbRIBBON_ITEMS)", pageId);
    }
}
