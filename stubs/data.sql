-- Stand-in sample data for the media center's video library database, written from what this
-- program's code reads and writes; loaded after the schema in mysql.sql or sqlite.sql.
-- Sample data for both schemas (mysql.sql and sqlite.sql). Genres: 1 Action, 2 Comedy, 3 Drama.
INSERT INTO path (idPath, strPath) VALUES
(1, '/srv/media/Movies/The Long Harbor (2004)/'),
(2, '/srv/media/Movies/A Quiet Field (2011)/'),
(3, '/srv/media/Movies/An Open Window (2015)/'),
(4, '/srv/media/Movies/Harbor Lights (2006)/'),
(5, '/srv/media/Movies/Harbor Lights Returns (2009)/'),
(6, '/srv/media/Movies2/Midnight Orchard (1998)/'),
(7, '/srv/media/Movies2/Copper Sky (2019)/'),
(8, '/srv/media/Movies2/The Last Lantern (2008)/'),
(9, '/srv/media/TV/The Night Desk/'),
(10, '/srv/media/TV/Garden Street/'),
(11, '/srv/media/TV/Signal Hill/');
INSERT INTO path (idPath, strPath, type) VALUES
(12, '/srv/media/Movies/', 'movie'),
(13, '/srv/media/Movies2/', 'movie'),
(14, '/srv/media/TV/', 'tvshow');

INSERT INTO files (idFile, idPath, strFilename, playCount, lastPlayed, dateAdded) VALUES
(1, 1, 'The Long Harbor (2004).mkv', 2, '2024-02-10 21:15:00', '2024-01-05 18:00:00'),
(2, 2, 'A Quiet Field.mkv', NULL, NULL, '2024-01-08 09:30:00'),
(3, 3, 'An Open Window.avi', 1, '2024-03-02 20:00:00', '2024-01-12 12:00:00'),
(4, 4, 'Harbor Lights.mkv', NULL, NULL, '2024-01-20 16:45:00'),
(5, 5, 'Harbor Lights Returns.mp4', NULL, NULL, '2024-02-01 10:10:00'),
(6, 6, 'Midnight Orchard.mkv', 3, '2024-03-15 22:40:00', '2024-02-14 19:00:00'),
(7, 7, 'Copper Sky.mkv', NULL, NULL, '2024-02-28 08:00:00'),
(8, 8, 'The Last Lantern.avi', NULL, NULL, '2024-03-10 14:20:00'),
(9, 9, 'The Night Desk S01E01.mkv', 1, '2024-03-20 21:00:00', '2024-03-11 10:00:00'),
(10, 9, 'The Night Desk S01E02.mkv', NULL, NULL, '2024-03-12 10:00:00'),
(11, 10, 'Garden Street S01E01.mkv', NULL, NULL, '2024-03-13 10:00:00'),
(12, 10, 'Garden Street S01E02.mkv', NULL, NULL, '2024-03-14 10:00:00'),
(13, 11, 'Signal Hill S01E01.mkv', NULL, NULL, '2024-03-16 10:00:00'),
(14, 11, 'Signal Hill S01E02.mkv', NULL, NULL, '2024-03-17 10:00:00');

INSERT INTO sets (idSet, strSet) VALUES (1, 'Harbor Collection'), (2, 'Orchard Saga');

-- c00 title, c01 plot, c05 rating, c06 writer, c07 year, c09 id, c10 sort title (left NULL:
-- the program fills it), c11 runtime (seconds), c12 MPAA, c14 genres, c15 director,
-- c16 original title, c18 studio, c19 trailer, c21 country, c22 full file path, c23 idPath.
INSERT INTO movie (idMovie, idFile, c00, c01, c05, c06, c07, c09, c10, c11, c12, c14, c15, c16, c18, c19, c21, c22, c23, idSet, Deleted) VALUES
(1, 1, 'The Long Harbor', 'A ferry captain''s last season on a stormy coast.', '7.4', 'Ruth Calloway', '2004', 'stub0001', NULL, '6120', 'Rated PG-13', 'Action / Drama', 'Piet Vander', 'Le Port Éloigné', 'North Quay Films', '', 'France', '/srv/media/Movies/The Long Harbor (2004)/The Long Harbor (2004).mkv', '1', 1, 0),
(2, 2, 'A Quiet Field', 'Two farmers share one field and no words.', '6.8', 'Jon Eld', '2011', 'stub0002', NULL, '5580', 'Rated PG', 'Drama', 'Hana Sato', 'A Quiet Field', 'Meadow Pictures', '', 'Canada', '/srv/media/Movies/A Quiet Field (2011)/A Quiet Field.mkv', '2', NULL, 0),
(3, 3, 'An Open Window', 'A tenant keeps finding the window open.', '7.0', 'Mia Torres', '2015', 'stub0003', NULL, '6300', 'Rated R', 'Comedy / Drama', 'Leo Grant', 'An Open Window', 'Sill Studio', '', 'USA', '/srv/media/Movies/An Open Window (2015)/An Open Window.avi', '3', NULL, 0),
(4, 4, 'Harbor Lights', 'Smugglers use the harbor lights as a code.', '6.5', 'Ruth Calloway', '2006', 'stub0004', NULL, '5940', 'Rated PG-13', 'Action', 'Piet Vander', 'Harbor Lights', 'North Quay Films', '', 'France', '/srv/media/Movies/Harbor Lights (2006)/Harbor Lights.mkv', '4', 1, 0),
(5, 5, 'Harbor Lights Returns', 'The code is back, and so is the captain.', '6.1', 'Ruth Calloway', '2009', 'stub0005', NULL, '6000', 'Rated PG-13', 'Action / Comedy', 'Piet Vander', 'Harbor Lights Returns', 'North Quay Films', '', 'France', '/srv/media/Movies/Harbor Lights Returns (2009)/Harbor Lights Returns.mp4', '5', 1, 0),
(6, 6, 'Midnight Orchard', 'An orchard keeper hears music at midnight.', '7.9', 'Ana Brill', '1998', 'stub0006', NULL, '6660', 'Rated PG', 'Drama', 'Omar Quist', 'Midnight Orchard', 'Appleyard', '', 'UK', '/srv/media/Movies2/Midnight Orchard (1998)/Midnight Orchard.mkv', '6', 2, 0),
(7, 7, 'Copper Sky', 'A desert town under a copper-colored sky.', '5.9', 'Tess Okoro', '2019', 'stub0007', NULL, '5400', 'Rated PG-13', '', 'Tess Okoro', 'Copper Sky', 'Red Mesa', '', 'USA', '/srv/media/Movies2/Copper Sky (2019)/Copper Sky.mkv', '7', NULL, 0),
(8, 8, 'The Last Lantern', 'The last lamplighter of a small town.', '7.2', 'Ivo Pesk', '2008', 'stub0008', NULL, '5760', 'Rated G', 'Comedy', 'Ivo Pesk', 'The Last Lantern', 'Wick Films', '', 'Germany', '/srv/media/Movies2/The Last Lantern (2008)/The Last Lantern.avi', '8', NULL, 0);

INSERT INTO setlinkmovie (idSet, idMovie) VALUES (1, 1), (1, 4), (1, 5), (2, 6);

INSERT INTO directorlinkmovie (idDirector, idMovie) VALUES (1, 1);

INSERT INTO genre (idGenre, strGenre) VALUES (1, 'Action'), (2, 'Comedy'), (3, 'Drama');

INSERT INTO genrelinkmovie (idGenre, idMovie) VALUES
(1, 1), (3, 1), (3, 2), (2, 3), (3, 3), (1, 4), (1, 5), (2, 5), (3, 6), (2, 8);

-- c00 title, c01 plot, c08 genres, c12 year, c13 idPath (fillComboTV joins it to path.idPath),
-- c15 sort title (left NULL: the program fills it), c16 runtime, c17 show folder,
-- c18 network, c19 status.
INSERT INTO tvshow (idShow, c00, c01, c08, c12, c13, c15, c16, c17, c18, c19) VALUES
(1, 'The Night Desk', 'Night shift at a city newspaper.', 'Comedy / Drama', '2018', '9', NULL, '30', '/srv/media/TV/The Night Desk/', 'Channel Nine', 'Continuing'),
(2, 'Garden Street', 'Neighbors on one street and their gardens.', 'Comedy', '2015', '10', NULL, '25', '/srv/media/TV/Garden Street/', 'Northlight TV', 'Ended'),
(3, 'Signal Hill', 'A radio station on a hill picks up strange signals.', 'Drama', '2021', '11', NULL, '50', '/srv/media/TV/Signal Hill/', 'Harbor Network', 'Continuing');

INSERT INTO genrelinktvshow (idGenre, idShow) VALUES (2, 1), (3, 1), (2, 2), (3, 3);

INSERT INTO tvshowlinkpath (idShow, idPath) VALUES (1, 9), (2, 10), (3, 11);

INSERT INTO seasons (idSeason, idShow, season) VALUES (1, 1, 1), (2, 2, 1), (3, 3, 1);

INSERT INTO episode (idEpisode, idFile, c00, c01, idShow) VALUES
(1, 9, 'Deadline', 'The first night on the desk.', 1),
(2, 10, 'Late Edition', 'A story breaks at 3 a.m.', 1),
(3, 11, 'Seedlings', 'New neighbors arrive.', 2),
(4, 12, 'The Fence', 'A fence goes up overnight.', 2),
(5, 13, 'First Signal', 'The station hears something.', 3),
(6, 14, 'Static', 'Nobody believes the recording.', 3);

INSERT INTO bookmark (idBookmark, idFile, timeInSeconds, totalTimeInSeconds, thumbNailImage, player, playerState, type) VALUES
(1, 2, 1325.5, 5580, NULL, 'VideoPlayer', '', 1),
(2, 1, 600, 6120, NULL, 'VideoPlayer', '', 0),
(3, 10, 845, 1800, NULL, 'VideoPlayer', '', 1);

INSERT INTO actors (idActor, strActor, strThumb) VALUES
(1, 'Mara Quill', ''), (2, 'Tobias Wren', ''), (3, 'Ines Calder', ''),
(4, 'Owen Marsh', ''), (5, 'Lena Brook', ''), (6, 'Felix Ardent', '');

INSERT INTO actorlinkmovie (idActor, idMovie, strRole, iOrder) VALUES
(1, 1, 'Captain Ines', 0), (2, 1, 'Harbor Master', 1), (3, 2, 'Farmer', 0), (4, 3, 'Tenant', 0),
(1, 4, 'Captain Ines', 0), (5, 4, 'Pilot', 1), (1, 5, 'Captain Ines', 0), (6, 6, 'Orchard Keeper', 0),
(3, 8, 'Lamplighter', 0);

INSERT INTO actorlinktvshow (idActor, idShow, strRole, iOrder) VALUES
(2, 1, 'Night Editor', 0), (5, 1, 'Reporter', 1), (4, 2, 'Neighbor', 0), (6, 3, 'Radio Operator', 0);
