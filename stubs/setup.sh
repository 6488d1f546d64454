#!/bin/bash
# Sets up the stand-in for the media center's databases (written from what this program's code
# reads and writes): MariaDB database MyVideos75 (user xbmc/xbmc), the SQLite files under
# $HOME/.config/XBMC/userdata, the cached thumbnails, and placeholder media under /srv/media.
# Run as root; re-runnable from any directory.
set -euo pipefail
DIR="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
DB=${TEST_DATABASE:-MyVideos75}

# (a) MariaDB
if ! mysqladmin ping --silent >/dev/null 2>&1; then
    service mariadb start
    for _ in $(seq 1 30); do
        mysqladmin ping --silent >/dev/null 2>&1 && break
        sleep 1
    done
fi

# (b) database, user, schema + data
mysql -e "CREATE DATABASE IF NOT EXISTS $DB CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'xbmc'@'localhost' IDENTIFIED BY 'xbmc';
CREATE USER IF NOT EXISTS 'xbmc'@'127.0.0.1' IDENTIFIED BY 'xbmc';
GRANT ALL PRIVILEGES ON $DB.* TO 'xbmc'@'localhost';
GRANT ALL PRIVILEGES ON $DB.* TO 'xbmc'@'127.0.0.1';
FLUSH PRIVILEGES;"
cat "$DIR/mysql.sql" "$DIR/data.sql" | mysql "$DB"

# (c) SQLite files and cached thumbnails
USERDATA="$HOME/.config/XBMC/userdata"
mkdir -p "$USERDATA/Database" "$USERDATA/Thumbnails/a" "$USERDATA/Thumbnails/b"
rm -f "$USERDATA/Database/MyVideos75.db" "$USERDATA/Database/Textures13.db"
load_sqlite() {  # load_sqlite DBFILE SQLFILE...
    local db="$1"; shift
    if command -v sqlite3 >/dev/null 2>&1; then
        cat "$@" | sqlite3 "$db"
    else
        cat "$@" | python3 -c 'import sqlite3,sys; c=sqlite3.connect(sys.argv[1]); c.executescript(sys.stdin.read()); c.commit()' "$db"
    fi
}
load_sqlite "$USERDATA/Database/MyVideos75.db" "$DIR/sqlite.sql" "$DIR/data.sql"
load_sqlite "$USERDATA/Database/Textures13.db" "$DIR/textures.sql"
cp "$DIR/thumb.png" "$USERDATA/Thumbnails/a/a1b2c3d4.png"
cp "$DIR/thumb.png" "$USERDATA/Thumbnails/b/b5e6f7a8.png"

# Placeholder media files (path.strPath + files.strFilename) and .tbn art
M=/srv/media
make_file() { mkdir -p "$(dirname "$1")"; : > "$1"; }
make_file "$M/Movies/The Long Harbor (2004)/The Long Harbor (2004).mkv"
make_file "$M/Movies/A Quiet Field (2011)/A Quiet Field.mkv"
make_file "$M/Movies/An Open Window (2015)/An Open Window.avi"
make_file "$M/Movies/Harbor Lights (2006)/Harbor Lights.mkv"
make_file "$M/Movies/Harbor Lights Returns (2009)/Harbor Lights Returns.mp4"
make_file "$M/Movies2/Midnight Orchard (1998)/Midnight Orchard.mkv"
make_file "$M/Movies2/Copper Sky (2019)/Copper Sky.mkv"
make_file "$M/Movies2/The Last Lantern (2008)/The Last Lantern.avi"
for ep in 01 02; do
    make_file "$M/TV/The Night Desk/The Night Desk S01E$ep.mkv"
    make_file "$M/TV/Garden Street/Garden Street S01E$ep.mkv"
    make_file "$M/TV/Signal Hill/Signal Hill S01E$ep.mkv"
done
# <file name without extension>.tbn beside the video (Form3); for the first movie this is also
# <folder>/<folder name>.tbn, the url in textures.sql.
cp "$DIR/thumb.png" "$M/Movies/The Long Harbor (2004)/The Long Harbor (2004).tbn"
cp "$DIR/thumb.png" "$M/Movies2/Midnight Orchard (1998)/Midnight Orchard.tbn"
cp "$DIR/thumb.png" "$M/TV/The Night Desk/The Night Desk.tbn"

# The program's fixed Windows paths (C:\...), for a start from the project folder: Mono turns \
# into / and keeps "C:", so the bookmark XML file is read from ./C:/ (the export goes to the
# documents folder, under Mono the home folder); SQLite takes
# the name as written, a file in . (Button9's MyVideos60.db).
ROOT="$(dirname "$DIR")"
mkdir -p "$ROOT/C:"
cp "$DIR/bookmarks_2013.07.10_10.08.06.xml" "$ROOT/C:/"
rm -f "$ROOT/"'C:\Users\BELREZO\AppData\Roaming\XBMC\userdata\Database\MyVideos60.db'
load_sqlite "$ROOT/"'C:\Users\BELREZO\AppData\Roaming\XBMC\userdata\Database\MyVideos60.db' "$DIR/sqlite.sql" "$DIR/data.sql"

echo "stub databases ready: MySQL $DB (xbmc/xbmc), $USERDATA/Database/MyVideos75.db, Textures13.db"
