-- The tests' sample data: three groups (one with a quote in its code), four sub-groups, two forms,
-- ranks 1 to 5, two patients, and in-patient (I) and out-patient (O) feedbacks in March and June
-- 2025 and today.
TRUNCATE PF_FEEDBACK_DETL, PF_FEEDBACK, PATIENT, PF_RANK, PF_FORM_DETL, PF_FORM, PF_SUBGROUP, PF_GROUP;

INSERT INTO PF_GROUP VALUES ('G1', 'Nursing'), ('G2', 'Housekeeping'), ('V''1', 'Visitors');
INSERT INTO PF_SUBGROUP VALUES ('S1', 'G1', 'Nursing care'), ('S2', 'G1', 'Doctor visit'), ('S3', 'G2', 'Room'), ('S4', 'V''1', 'Visitor''s lounge');
INSERT INTO PF_FORM VALUES (1, 'In-patient feedback'), (2, 'Discharge feedback');
INSERT INTO PF_FORM_DETL VALUES
    (1, 1, 'G1', 'S1', 'nurses were courteous', 1, 'Y'),
    (2, 1, 'G1', 'S1', 'call bell answered promptly', 2, 'Y'),
    (3, 1, 'G1', 'S2', 'doctor explained the treatment', 1, 'Y'),
    (4, 1, 'G2', 'S3', 'room was clean', 1, 'Y'),
    (5, 1, 'G2', 'S3', 'retired question', 2, 'N'),
    (6, 2, 'G1', 'S1', 'discharge was explained', 1, 'Y'),
    (7, 2, 'V''1', 'S4', 'lounge was quiet', 2, 'Y');
INSERT INTO PF_RANK VALUES (1, 'excellent', 'Y', 5), (2, 'very good', 'Y', 4), (3, 'good', 'Y', 3), (4, 'fair', 'Y', 2), (5, 'poor', 'Y', 1);
INSERT INTO PATIENT VALUES
    ('P1', 'john smith', '12 Main Street', 'Old Town', 'Springfield', 'State', 'M', '1980-05-10', 'john@example.com', '5550001'),
    ('P2', 'mary jones', '4 Lake Road', NULL, NULL, NULL, 'F', '1975-01-20', NULL, '5550002');

-- Answer PSI = value * 100 / 5.  Feedback 1: 100, 60, 80, 40 (total 70); feedback 2: 80, 40, 40, 80;
-- feedback 5: 100, 80.
INSERT INTO PF_FEEDBACK VALUES
    (1, 1, 'P1', 'I', '2025-03-10', 'Very good stay, food < expected'),
    (2, 1, 'P2', 'I', '2025-03-20', NULL),
    (3, 1, 'P1', 'O', '2025-03-15', NULL),
    (4, 1, 'P2', 'I', '2025-06-05', NULL),
    (5, 2, 'P1', 'I', '2025-03-12', NULL),
    (6, 1, 'P2', 'I', CURRENT_DATE, NULL);
INSERT INTO PF_FEEDBACK_DETL VALUES
    (1, 1, 5, 'kind staff', 'thanked the staff'), (1, 2, 3, 'slow at night', 'night nurse added'),
    (1, 3, 4, 'doctor''s visit < 5 min', 'wait < 10 min promised'), (1, 4, 2, 'dusty', 'cleaned again'),
    (2, 1, 4, NULL, NULL), (2, 2, 2, NULL, NULL), (2, 3, 2, NULL, NULL), (2, 4, 4, NULL, NULL),
    (3, 1, 1, NULL, NULL), (3, 2, 1, NULL, NULL), (3, 3, 1, NULL, NULL), (3, 4, 1, NULL, NULL),
    (4, 1, 4, NULL, NULL), (4, 3, 2, NULL, NULL),
    (5, 6, 5, NULL, NULL), (5, 7, 4, NULL, NULL),
    (6, 1, 2, NULL, NULL);
