-- Stand-in for the media center's textures database (SQLite), written from what this program's
-- code reads (url, cachedurl). Load: sqlite3 FILE < textures.sql
-- getMovieInfo shows a cover when url contains <folder of c22> + "/" + <folder name> + ".tbn";
-- cachedurl is relative to <ApplicationData>/XBMC/userdata/Thumbnails/.
DROP TABLE IF EXISTS texture;
CREATE TABLE texture (id INTEGER PRIMARY KEY, url TEXT, cachedurl TEXT);
INSERT INTO texture (id, url, cachedurl) VALUES
(1, '/srv/media/Movies/The Long Harbor (2004)/The Long Harbor (2004).tbn', 'a/a1b2c3d4.png'),
(2, '/srv/media/TV/The Night Desk/The Night Desk.tbn', 'b/b5e6f7a8.png');
