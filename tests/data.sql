DELETE FROM BuzzeBeeComputerConfig;
DELETE FROM ComputerName;
DELETE FROM ProductLevel;
INSERT INTO ProductLevel VALUES (1, 'S01', 'Shop One'), (2, 'S02', 'Shop Two'), (3, 'S03', 'Empty Shop');
INSERT INTO ComputerName VALUES (1, 'POS-1', 1), (2, 'POS-2', 1), (3, 'POS-3', 2), (4, 'POS-4', 2);
INSERT INTO BuzzeBeeComputerConfig VALUES (1, 'T-1', 7, '2026-01-01'), (3, 'T-3', 7, '2026-01-01');
